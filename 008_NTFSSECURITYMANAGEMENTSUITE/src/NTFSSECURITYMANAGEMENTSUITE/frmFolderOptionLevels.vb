' A dialog that lets the user pick one folder-level option: leaf folders only, only on level N, up
' to level N, or after level N. For each of the three numbered options, a spinner holds N and the
' label beside it shows the matching English ordinal suffix. Pressing OK checks the chosen level,
' writes the choice into the flags, Subfolderlevel and the suffix, and closes the form.
' FormClosing then reports OK only if cmdOK_Click started the close. The caller reads the public
' properties once the dialog has closed.
Namespace NTFSSECURITYMANAGEMENTSUITE
Public Class frmFolderOptionLevels

    ''' <summary>
    ''' A valid OK click sets the chosen option's flag True and the other three False, so the four
    ''' Apply flags read as one choice.
    ''' </summary>
    Dim _ApplyLeafNodes As Boolean = False
    ''' <summary>
    ''' N from the checked option's spinner, which is at least 1 after a valid OK; the leaf option
    ''' sets it to 0.
    ''' </summary>
    Dim _Subfolderlevel As Integer = 0
    Dim _SelectedLevel As Integer = 0
    Dim _IncludeLevels As Boolean = False
    Dim _ApplyonNlevel As Boolean = False
    Dim _ApplyUptoNlevel As Boolean = False
    Dim _ApplyafterNlevel As Boolean = False
    Dim _Replacesuffix As String = String.Empty
    ''' <summary>
    ''' True only while cmdOK_Click runs, so FormClosing can tell an OK close from Cancel or the
    ''' title-bar button.
    ''' </summary>
    Dim _ClosingFromOK As Boolean = False

#Region "Properties"

    Public Property ApplyLeafNodes() As Boolean
        Get
            Return _ApplyLeafNodes
        End Get
        Set(ByVal value As Boolean)
            _ApplyLeafNodes = value
        End Set
    End Property

    Public Property Subfolderlevel() As Integer
        Get
            Return _Subfolderlevel
        End Get
        Set(ByVal value As Integer)
            _Subfolderlevel = value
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

    Public Property ApplyonNlevel() As Boolean
        Get
            Return _ApplyonNlevel
        End Get
        Set(ByVal value As Boolean)
            _ApplyonNlevel = value
        End Set
    End Property

    Public Property ApplyUptoNlevel() As Boolean
        Get
            Return _ApplyUptoNlevel
        End Get
        Set(ByVal value As Boolean)
            _ApplyUptoNlevel = value
        End Set
    End Property

    Public Property ApplyafterNlevel() As Boolean
        Get
            Return _ApplyafterNlevel
        End Get
        Set(ByVal value As Boolean)
            _ApplyafterNlevel = value
        End Set
    End Property

    ''' <summary>
    ''' Suffix text of the chosen level, such as "st" or "th".
    ''' </summary>
    Public Property ReplaceSuffix() As String
        Get
            Return _Replacesuffix
        End Get
        Set(ByVal value As String)
            _Replacesuffix = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Radios are tested in the order after, up to, only on, leaf, and the first checked one wins.
    ''' Only a branch that passes its checks calls Close; the others show a message and leave the
    ''' dialog open.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        _ClosingFromOK = True
        ' With no option checked, nothing is stored and the form stays open.
        If ApplyLeafOnlyRadio.Checked = False And ApplyAfterRadio.Checked = False And ApplyOnlyonRadio.Checked = False And ApplyUptoRadio.Checked = False Then
            MsgBox("Select at least one folder level option", MsgBoxStyle.Information, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
        Else
            If (ApplyAfterRadio.Checked = True) Then
                ' A level of 0 or less is reset to 1 and the form stays open, so the user must
                ' press OK again. Setting the value also fires ValueChanged, which changes the
                ' label to "st".
                If UDApplyafter.Value <= 0 Then
                    UDApplyafter.Value = 1
                    MsgBox("The sub-folder level value must be at least 1.", MsgBoxStyle.Information, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                Else
                    _ApplyafterNlevel = True
                    Subfolderlevel = CInt(UDApplyafter.Value)
                    ' The suffix is copied from the label that the spinner's ValueChanged handler
                    ' already filled in, not worked out again here.
                    _Replacesuffix = AfterOrdinalLabel.Text
                    _ApplyonNlevel = False
                    _ApplyUptoNlevel = False
                    _ApplyLeafNodes = False
                    Me.Close()
                End If
            ElseIf (ApplyUptoRadio.Checked = True) Then
                If UDApplyUpto.Value <= 0 Then
                    UDApplyUpto.Value = 1
                    MsgBox("The sub-folder level value must be at least 1.", MsgBoxStyle.Information, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                Else
                    _ApplyUptoNlevel = True
                    Subfolderlevel = CInt(UDApplyUpto.Value)
                    _Replacesuffix = UptoOrdinalLabel.Text
                    _ApplyafterNlevel = False
                    _ApplyonNlevel = False
                    _ApplyLeafNodes = False
                    Me.Close()
                End If
            ElseIf ApplyOnlyonRadio.Checked = True Then
                If UDApplyOnlyon.Value <= 0 Then
                    UDApplyOnlyon.Value = 1
                    MsgBox("The sub-folder level value must be at least 1.", MsgBoxStyle.Information, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                Else
                    _ApplyonNlevel = True
                    Subfolderlevel = Convert.ToInt32(UDApplyOnlyon.Value)
                    _Replacesuffix = OnlyonOrdinalLabel.Text
                    _ApplyUptoNlevel = False
                    _ApplyafterNlevel = False
                    _ApplyLeafNodes = False
                    Me.Close()
                End If
            ElseIf ApplyLeafOnlyRadio.Checked = True Then
                ' The leaf option has no spinner, so the level is 0 and the suffix is empty.
                _ApplyLeafNodes = True
                _ApplyonNlevel = False
                Subfolderlevel = 0
                _Replacesuffix = String.Empty
                _ApplyUptoNlevel = False
                _ApplyafterNlevel = False
                Me.Close()
            Else
                Subfolderlevel = 0
                _ApplyonNlevel = False
                _ApplyUptoNlevel = False
                _ApplyafterNlevel = False
                _ApplyLeafNodes = False
                Me.Close()
            End If
        End If
        ' Close sends the close message at once, so FormClosing has already run by this point.
        ' Clearing the flag afterwards means that, after a failed check, any later close is
        ' treated as not OK.
        _ClosingFromOK = False
    End Sub

    ''' <summary>
    ''' FormClosing exits at once, so the flags and level keep their earlier values. The suffix may
    ''' still have changed, because spinner edits write it directly.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Each radio turns its own spinner and ordinal label on or off. Switching options therefore
    ''' disables the old pair and enables the new one, and only the checked option's N can be
    ''' edited.
    ''' </summary>
    Private Sub rdoApplyUpto_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ApplyUptoRadio.CheckedChanged
        If ApplyUptoRadio.Checked = True Then
            Me.UDApplyUpto.Enabled = True
            Me.UptoOrdinalLabel.Enabled = True
        Else
            Me.UDApplyUpto.Enabled = False
            Me.UptoOrdinalLabel.Enabled = False
        End If
    End Sub


    Private Sub rdoApplyonlyon_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ApplyOnlyonRadio.CheckedChanged
        If ApplyOnlyonRadio.Checked = True Then
            Me.UDApplyOnlyon.Enabled = True
            Me.OnlyonOrdinalLabel.Enabled = True
        Else
            Me.UDApplyOnlyon.Enabled = False
            Me.OnlyonOrdinalLabel.Enabled = False
        End If
    End Sub

    Private Sub rdoApplyafter_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ApplyAfterRadio.CheckedChanged
        If ApplyAfterRadio.Checked = True Then
            Me.UDApplyafter.Enabled = True
            Me.AfterOrdinalLabel.Enabled = True
        Else
            Me.UDApplyafter.Enabled = False
            Me.AfterOrdinalLabel.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Picks the suffix from the last two digits. The value is reduced mod 100, then mod 10 unless
    ''' it is 11 to 13. For example, 23 becomes 3 and gets "rd", 101 becomes 1 and gets "st", and
    ''' 112 stays 12 and gets "th".
    ''' </summary>
    Private Sub UDApplyUpto_ValueChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles UDApplyUpto.ValueChanged
        Dim Upto As Integer = CInt(UDApplyUpto.Value)
        ' Values outside 1 to 255 are not reduced, so none of them can equal 1, 2 or 3, and every
        ' one of them, 0 included, gets "th".
        If Upto > 0 And Upto <= 255 Then
            Upto = Upto Mod 100
            If Not (Upto = 11 Or Upto = 12 Or Upto = 13) Then
                Upto = Upto Mod 10
            End If
        End If
        If Upto = 1 Then
            Me.UptoOrdinalLabel.Text = "st"
            ' All three spinners write this one field, so it holds the suffix of whichever spinner
            ' changed last until OK sets it to the checked option's suffix.
            _Replacesuffix = Me.UptoOrdinalLabel.Text
        ElseIf Upto = 2 Then
            Me.UptoOrdinalLabel.Text = "nd"
            _Replacesuffix = Me.UptoOrdinalLabel.Text
        ElseIf Upto = 3 Then
            Me.UptoOrdinalLabel.Text = "rd"
            _Replacesuffix = Me.UptoOrdinalLabel.Text
        Else
            Me.UptoOrdinalLabel.Text = "th"
            _Replacesuffix = Me.UptoOrdinalLabel.Text
        End If
    End Sub

    ''' <summary>
    ''' Uses the same ordinal rule as the up-to spinner, applied to the after-level spinner and its
    ''' label.
    ''' </summary>
    Private Sub UDApplyafter_ValueChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles UDApplyafter.ValueChanged
        Dim after As Integer = CInt(UDApplyafter.Value)
        If after > 0 And after <= 255 Then
            after = after Mod 100
            If Not (after = 11 Or after = 12 Or after = 13) Then
                after = after Mod 10
            End If
        End If
        If after = 1 Then
            Me.AfterOrdinalLabel.Text = "st"
            _Replacesuffix = Me.AfterOrdinalLabel.Text
        ElseIf after = 2 Then
            Me.AfterOrdinalLabel.Text = "nd"
            _Replacesuffix = Me.AfterOrdinalLabel.Text
        ElseIf after = 3 Then
            Me.AfterOrdinalLabel.Text = "rd"
            _Replacesuffix = Me.AfterOrdinalLabel.Text
        Else
            Me.AfterOrdinalLabel.Text = "th"
            _Replacesuffix = Me.AfterOrdinalLabel.Text
        End If
    End Sub

    ''' <summary>
    ''' Uses the same ordinal rule, applied to the only-on spinner and its label.
    ''' </summary>
    Private Sub UDApplyOnlyon_ValueChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles UDApplyOnlyon.ValueChanged
        Dim Onlyonn As Integer = CInt(UDApplyOnlyon.Value)
        If Onlyonn > 0 And Onlyonn <= 255 Then
            Onlyonn = Onlyonn Mod 100
            If Not (Onlyonn = 11 Or Onlyonn = 12 Or Onlyonn = 13) Then
                Onlyonn = Onlyonn Mod 10
            End If
        End If
        If Onlyonn = 1 Then
            Me.OnlyonOrdinalLabel.Text = "st"
            _Replacesuffix = Me.OnlyonOrdinalLabel.Text
        ElseIf Onlyonn = 2 Then
            Me.OnlyonOrdinalLabel.Text = "nd"
            _Replacesuffix = Me.OnlyonOrdinalLabel.Text
        ElseIf Onlyonn = 3 Then
            Me.OnlyonOrdinalLabel.Text = "rd"
            _Replacesuffix = Me.OnlyonOrdinalLabel.Text
        Else
            Me.OnlyonOrdinalLabel.Text = "th"
            _Replacesuffix = Me.OnlyonOrdinalLabel.Text
        End If
    End Sub

    ''' <summary>
    ''' Typed edits rerun the suffix logic, so the label can follow the spinner text and not only
    ''' arrow clicks.
    ''' </summary>
    Private Sub UDApplyOnlyon_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles UDApplyOnlyon.TextChanged
        UDApplyOnlyon_ValueChanged(Me.UDApplyOnlyon, New System.EventArgs())
    End Sub

    Private Sub UDApplyafter_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles UDApplyafter.TextChanged
        UDApplyafter_ValueChanged(Me.UDApplyafter, New System.EventArgs())
    End Sub

    Private Sub UDApplyUpto_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles UDApplyUpto.TextChanged
        UDApplyUpto_ValueChanged(Me.UDApplyUpto, New System.EventArgs())
    End Sub

    ''' <summary>
    ''' Runs on every close, including Cancel and the title-bar close button, but copies the
    ''' checked option into the flags only when OK closed the form, and then reports OK to the
    ''' caller. It only ever sets flags, never clears them, and the leaf branch leaves
    ''' Subfolderlevel as it was.
    ''' </summary>
    Private Sub frmFolderOptionLevels_FormClosing(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If Not _ClosingFromOK Then Exit Sub
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        ' Checks the radios in the order up to, only on, after, leaf. With a single radio checked,
        ' this stores the same choice and level that cmdOK_Click has just written.
        If (Me.ApplyUptoRadio.Checked = True) Then
            _ApplyUptoNlevel = True
            Subfolderlevel = CInt(Me.UDApplyUpto.Value)
        ElseIf Me.ApplyOnlyonRadio.Checked = True Then
            _ApplyonNlevel = True
            Subfolderlevel = CInt(UDApplyOnlyon.Value)
        ElseIf (Me.ApplyAfterRadio.Checked = True) Then
            _ApplyafterNlevel = True
            Subfolderlevel = CInt(Me.UDApplyafter.Value)
        ElseIf Me.ApplyLeafOnlyRadio.Checked = True Then
            _ApplyLeafNodes = True
        End If
    End Sub
End Class
End Namespace
