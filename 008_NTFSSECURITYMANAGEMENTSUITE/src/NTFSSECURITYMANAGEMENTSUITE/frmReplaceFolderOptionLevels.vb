Imports NTFSSecurityManagementSuiteCommon

Namespace NTFSSECURITYMANAGEMENTSUITE
Public Class frmReplaceFolderOptionLevels
    ''' <summary>
    ''' The caller reads these after the dialog closes. Subfolderlevel is 0 when no level applies,
    ''' as with leaf nodes.
    ''' </summary>
    Public Property ReplaceLeafNodes As Boolean = False
    Public Property Subfolderlevel As Integer = 0
    Public Property ReplaceonNlevel As Boolean = False
    Public Property ReplaceUptoNlevel As Boolean = False
    Public Property ReplaceafterNlevel As Boolean = False
    Public Property ReplaceSuffix As String = String.Empty

    ''' <summary>
    ''' cmdOK_Click function is used to assign values.
    ''' </summary>
    Private Sub cmdOK_Click(sender As System.Object, e As System.EventArgs) Handles cmdOK.Click
        ' Condition for select at least one Option
        If rdoReplaceLeafnodes.Checked = False And rdoReplaceafter.Checked = False And rdoReplaceonlyon.Checked = False And rdoReplaceUpto.Checked = False Then
            ' Display Message when no option selected
            MsgBox("Select at least one sub-folder level option", MsgBoxStyle.Information, mVariables.GStr_MsgCap)
        Else
            ' Condition for Include folder after level 
            If rdoReplaceafter.Checked Then
                If UDApplyafter.Value <= 0 Then
                    UDApplyafter.Value = 1
                    MsgBox("The sub-folder level value must be at least 1.", MsgBoxStyle.Information, mVariables.GStr_MsgCap)
                    Exit Sub
                Else
                    ' Clearing the other flags keeps exactly one mode flag True for the caller.
                    ReplaceafterNlevel = True
                    Subfolderlevel = CInt(UDApplyafter.Value)
                    ReplaceSuffix = AfterLevelSuffixLabel.Text
                    ReplaceonNlevel = False
                    ReplaceUptoNlevel = False
                    ReplaceLeafNodes = False
                End If
                ' Condition for Include folder up to level 
            ElseIf rdoReplaceUpto.Checked Then
                If UDApplyUpto.Value <= 0 Then
                    UDApplyUpto.Value = 1
                    MsgBox("The sub-folder level value must be at least 1.", MsgBoxStyle.Information, mVariables.GStr_MsgCap)
                    Exit Sub
                Else
                    ' Clearing the other flags keeps exactly one mode flag True for the caller.
                    ReplaceUptoNlevel = True
                    Subfolderlevel = CInt(UDApplyUpto.Value)
                    ReplaceSuffix = UptoLevelSuffixLabel.Text
                    ReplaceafterNlevel = False
                    ReplaceonNlevel = False
                    ReplaceLeafNodes = False
                End If
            ElseIf rdoReplaceonlyon.Checked Then
                If UDApplyOnlyon.Value <= 0 Then
                    UDApplyOnlyon.Value = 1
                    MsgBox("The sub-folder level value must be at least 1.", MsgBoxStyle.Information, mVariables.GStr_MsgCap)
                    Exit Sub
                Else
                    ' Clearing the other flags keeps exactly one mode flag True for the caller.
                    ReplaceonNlevel = True
                    Subfolderlevel = CInt(UDApplyOnlyon.Value)
                    ReplaceSuffix = OnLevelSuffixLabel.Text
                    ReplaceUptoNlevel = False
                    ReplaceafterNlevel = False
                    ReplaceLeafNodes = False
                End If
            ElseIf rdoReplaceLeafnodes.Checked Then
                ' Leaf nodes carry no level, so Subfolderlevel is reset to 0 here.
                ReplaceLeafNodes = True
                ReplaceonNlevel = False
                Subfolderlevel = 0
                ReplaceSuffix = String.Empty
                ReplaceUptoNlevel = False
                ReplaceafterNlevel = False
            Else
                Subfolderlevel = 0
                ReplaceonNlevel = False
                ReplaceUptoNlevel = False
                ReplaceafterNlevel = False
                ReplaceLeafNodes = False
            End If
            ' Close raises FormClosing, which writes the checked option's flag and level again.
            ' The OK result tells the caller to take them.
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' cmdCancel_Click function is used to close the form.
    ''' </summary>
    Private Sub cmdCancel_Click(sender As System.Object, e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' rdoReplaceUpto_CheckedChanged function is used to enable/disable the level control and its suffix when selecting the specific radio button.
    ''' </summary>
    Private Sub rdoReplaceUpto_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles rdoReplaceUpto.CheckedChanged
        ' Condition for Enable/Disable control for Selected RadioButton
        If rdoReplaceUpto.Checked = True Then
            ' Each radio button enables only its own spin box and suffix. All of them start
            ' disabled in the designer and no option starts checked, so no level can be edited
            ' until an option is picked.
            UDApplyUpto.Enabled = True
            UptoLevelSuffixLabel.Enabled = True
        Else
            UDApplyUpto.Enabled = False
            UptoLevelSuffixLabel.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' rdoReplaceonlyon_CheckedChanged function is used to enable/disable the level control and its suffix when selecting the specific radio button.
    ''' </summary>
    Private Sub rdoReplaceonlyon_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles rdoReplaceonlyon.CheckedChanged
        ' Condition for Enable/Disable control for Selected RadioButton
        If rdoReplaceonlyon.Checked = True Then
            UDApplyOnlyon.Enabled = True
            OnLevelSuffixLabel.Enabled = True
        Else
            UDApplyOnlyon.Enabled = False
            OnLevelSuffixLabel.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' rdoReplaceafter_CheckedChanged function is used to enable/disable the level control and its suffix when selecting the specific radio button.
    ''' </summary>
    Private Sub rdoReplaceafter_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles rdoReplaceafter.CheckedChanged
        ' Condition for Enable/Disable control for Selected RadioButton
        If rdoReplaceafter.Checked = True Then
            UDApplyafter.Enabled = True
            AfterLevelSuffixLabel.Enabled = True
        Else
            UDApplyafter.Enabled = False
            AfterLevelSuffixLabel.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' rdoReplaceLeafnodes_CheckedChanged function keeps the leaf nodes radio button in its selected state.
    ''' </summary>
    Private Sub rdoReplaceLeafnodes_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles rdoReplaceLeafnodes.CheckedChanged
        If rdoReplaceLeafnodes.Checked = True Then
            rdoReplaceLeafnodes.Checked = True
        Else
            rdoReplaceLeafnodes.Checked = False
        End If

    End Sub

    ''' <summary>
    ''' UDApplyOnlyon_TextChanged function is used to refresh the ordinal suffix when the text changes.
    ''' </summary>
    Private Sub UDApplyOnlyon_TextChanged(sender As System.Object, e As System.EventArgs) Handles UDApplyOnlyon.TextChanged
        ' Reuses the suffix logic so the label stays in step on both text and value events.
        UDApplyOnlyon_ValueChanged(UDApplyOnlyon, New System.EventArgs())
    End Sub

    ''' <summary>
    ''' UDApplyafter_TextChanged function is used to refresh the ordinal suffix when the text changes.
    ''' </summary>
    Private Sub UDApplyafter_TextChanged(sender As System.Object, e As System.EventArgs) Handles UDApplyafter.TextChanged
        ' Reuses the suffix logic so the label stays in step on both text and value events.
        UDApplyafter_ValueChanged(UDApplyafter, New System.EventArgs())
    End Sub

    ''' <summary>
    ''' UDApplyUpto_TextChanged function is used to refresh the ordinal suffix when the text changes.
    ''' </summary>
    Private Sub UDApplyUpto_TextChanged(sender As System.Object, e As System.EventArgs) Handles UDApplyUpto.TextChanged
        ' Reuses the suffix logic so the label stays in step on both text and value events.
        UDApplyUpto_ValueChanged(UDApplyUpto, New System.EventArgs())
    End Sub

    ''' <summary>
    ''' UDApplyOnlyon_ValueChanged function is used for configuring the ordinal suffix of the sub-folder level. 
    ''' The 1st, 2nd and 3rd levels require special cases. All other levels are appended with "th".
    ''' </summary>
    Private Sub UDApplyOnlyon_ValueChanged(sender As System.Object, e As System.EventArgs) Handles UDApplyOnlyon.ValueChanged
        Dim iDayValue As Integer = CInt(UDApplyOnlyon.Value)
        ' The bounds match the designer's Minimum and Maximum of 1 and 255. A value outside them,
        ' such as 0, skips the reduction and falls through to "th".
        If iDayValue > 0 And iDayValue <= 255 Then
            ' Levels 11, 12 and 13 take "th" despite ending in 1 to 3, so the last two digits are
            ' checked first. For example, 112 becomes 12 and gets "th", 23 becomes 3 and gets
            ' "rd", and 101 becomes 1 and gets "st".
            iDayValue = iDayValue Mod 100
            If (iDayValue <> 11) And (iDayValue <> 12) And (iDayValue <> 13) Then
                iDayValue = iDayValue Mod 10
            End If
        End If
        If iDayValue = 1 Then
            OnLevelSuffixLabel.Text = "st"
        ElseIf iDayValue = 2 Then
            OnLevelSuffixLabel.Text = "nd"
        ElseIf iDayValue = 3 Then
            OnLevelSuffixLabel.Text = "rd"
        Else
            OnLevelSuffixLabel.Text = "th"
        End If
        ' ReplaceSuffix holds the suffix of whichever spin box changed last, until OK sets it to the
        ' checked option's suffix.
        ReplaceSuffix = OnLevelSuffixLabel.Text
    End Sub

    ''' <summary>
    ''' UDApplyafter_ValueChanged function is used for configuring the ordinal suffix of the sub-folder level. 
    ''' The 1st, 2nd and 3rd levels require special cases. All other levels are appended with "th".
    ''' </summary>
    Private Sub UDApplyafter_ValueChanged(sender As System.Object, e As System.EventArgs) Handles UDApplyafter.ValueChanged
        Dim iDayValue As Integer = CInt(UDApplyafter.Value)
        If iDayValue > 0 And iDayValue <= 255 Then
            iDayValue = iDayValue Mod 100
            If (iDayValue <> 11) And (iDayValue <> 12) And (iDayValue <> 13) Then
                iDayValue = iDayValue Mod 10
            End If
        End If
        If iDayValue = 1 Then
            AfterLevelSuffixLabel.Text = "st"
        ElseIf iDayValue = 2 Then
            AfterLevelSuffixLabel.Text = "nd"
        ElseIf iDayValue = 3 Then
            AfterLevelSuffixLabel.Text = "rd"
        Else
            AfterLevelSuffixLabel.Text = "th"
        End If
        ' ReplaceSuffix holds the suffix of whichever spin box changed last, until OK sets it to the
        ' checked option's suffix.
        ReplaceSuffix = AfterLevelSuffixLabel.Text
    End Sub

    ''' <summary>
    ''' UDApplyUpto_ValueChanged function is used for configuring the ordinal suffix of the sub-folder level. 
    ''' The 1st, 2nd and 3rd levels require special cases. All other levels are appended with "th".
    ''' </summary>
    Private Sub UDApplyUpto_ValueChanged(sender As System.Object, e As System.EventArgs) Handles UDApplyUpto.ValueChanged
        Dim iDayValue As Integer = CInt(UDApplyUpto.Value)
        If iDayValue > 0 And iDayValue <= 255 Then
            iDayValue = iDayValue Mod 100
            If (iDayValue <> 11) And (iDayValue <> 12) And (iDayValue <> 13) Then
                iDayValue = iDayValue Mod 10
            End If
        End If
        If iDayValue = 1 Then
            UptoLevelSuffixLabel.Text = "st"
        ElseIf iDayValue = 2 Then
            UptoLevelSuffixLabel.Text = "nd"
        ElseIf iDayValue = 3 Then
            UptoLevelSuffixLabel.Text = "rd"
        Else
            UptoLevelSuffixLabel.Text = "th"
        End If
        ' ReplaceSuffix holds the suffix of whichever spin box changed last, until OK sets it to the
        ' checked option's suffix.
        ReplaceSuffix = UptoLevelSuffixLabel.Text
    End Sub

    ''' <summary>
    ''' frmReplaceFolderOptionLevels_FormClosing function is used to assign the selected level option when the form closes.
    ''' </summary>
    Private Sub frmReplaceFolderOptionLevels_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Condition for Assign value According to selection
        If rdoReplaceUpto.Checked = True Then
            ReplaceUptoNlevel = True
            Subfolderlevel = CInt(UDApplyUpto.Value)
        ElseIf rdoReplaceonlyon.Checked = True Then
            ReplaceonNlevel = True
            Subfolderlevel = CInt(UDApplyOnlyon.Value)
        ElseIf rdoReplaceafter.Checked = True Then
            ReplaceafterNlevel = True
            Subfolderlevel = CInt(UDApplyafter.Value)
        ElseIf rdoReplaceLeafnodes.Checked = True Then
            ReplaceLeafNodes = True
        End If
    End Sub

End Class
End Namespace
