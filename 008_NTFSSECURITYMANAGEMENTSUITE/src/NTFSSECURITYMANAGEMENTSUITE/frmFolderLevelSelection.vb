' Dialog that lets the user choose one folder-level scope: apply only on level N, up to level N,
' after level N, or to leaf folders. The caller reads the choice from public properties after the
' form closes. Each of the three numeric spinners turns its value into an ordinal suffix shown in
' its label and copied into the shared suffix field. OK checks the chosen option, sets its flag,
' level and suffix, clears the other flags, then sets DialogResult to OK and closes. FormClosing
' then writes the checked option again, but only when the result is OK.
Imports NTFSSecurityManagementSuiteCommon

Namespace NTFSSECURITYMANAGEMENTSUITE
Public Class frmFolderLevelSelection
    ''' <summary>
    ''' Exposed only through IncludeLevels; no handler in this form changes it.
    ''' </summary>
    Private mIncludelevels As Boolean = False
    Private mApplyonNlevel As Boolean = False
    Private mApplyUptoNlevel As Boolean = False
    Private mApplyUptoafterN As Boolean = False
    Private mApplyLeafNodes As Boolean = False
    ''' <summary>
    ''' Holds the chosen spinner value, or 0 when the leaf option is chosen.
    ''' </summary>
    Private mSublevel As Int32 = 0
    Private mFinalvalue As Integer = 0
    ''' <summary>
    ''' Shared by all three spinners. It holds the suffix last computed by any of them, until OK
    ''' sets it to the checked option's suffix.
    ''' </summary>
    Private mSuffix As String = String.Empty
    Public Property ApplyLeafNodes As Boolean
        Get
            Return mApplyLeafNodes
        End Get
        Set(ByVal value As Boolean)
            mApplyLeafNodes = value
        End Set
    End Property
    ''' <summary>
    ''' The spinner's decimal Value is narrowed to Integer when the OK or closing handler assigns it
    ''' here.
    ''' </summary>
    Public Property Subfolderlevel As Integer
        Get
            Return mSublevel
        End Get
        Set(ByVal value As Integer)
            mSublevel = value
        End Set
    End Property
    Public Property IncludeLevels As Boolean
        Get
            Return mIncludelevels
        End Get
        Set(ByVal value As Boolean)
            mIncludelevels = value
        End Set
    End Property
    Public Property ApplyonNlevel As Boolean
        Get
            Return mApplyonNlevel
        End Get
        Set(ByVal value As Boolean)
            mApplyonNlevel = value
        End Set
    End Property
    Public Property ApplyUptoNlevel As Boolean
        Get
            Return mApplyUptoNlevel
        End Get
        Set(ByVal value As Boolean)
            mApplyUptoNlevel = value
        End Set
    End Property
    ''' <summary>
    ''' Backed by mApplyUptoafterN and set when the after-level option is chosen.
    ''' </summary>
    Public Property ApplyafterNlevel As Boolean
        Get
            Return mApplyUptoafterN
        End Get
        Set(ByVal value As Boolean)
            mApplyUptoafterN = value
        End Set
    End Property
    ''' <summary>
    ''' A caller may set this before showing the form, but any spinner value change overwrites it
    ''' through mSuffix.
    ''' </summary>
    Public Property RevokeSuffix As String
        Get
            Return mSuffix
        End Get
        Set(ByVal value As String)
            mSuffix = value
        End Set
    End Property
    ''' <summary>
    ''' Validates the checked option and records it. On bad input it shows a message and returns
    ''' without setting DialogResult, so the form stays open.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        ' With no option checked, no flags are changed and the user must pick one.
        If ApplyLeafRadio.Checked = False And ApplyAfterRadio.Checked = False And ApplyOnlyonRadio.Checked = False And ApplyUptoRadio.Checked = False Then
            MsgBox("Select at least one folder level option.", MsgBoxStyle.Information, mVariables.GStr_MsgCap)
            Exit Sub
        End If
        If ApplyAfterRadio.Checked = True Then
            ' A value of 0 or below is reset to 1 before returning, so the user sees the corrected
            ' value. That reset raises ValueChanged, which makes the suffix "st".
            If UDApplyafter.Value <= 0 Then
                UDApplyafter.Value = 1
                MsgBox("The sub-folder level value must be at least 1.", MsgBoxStyle.Information, mVariables.GStr_MsgCap)
                Exit Sub
            End If
            ApplyafterNlevel = True
            Subfolderlevel = UDApplyafter.Value
            ' The label text already matches the spinner value, e.g. 22 gives "nd", so the suffix
            ' handed back agrees with the level.
            RevokeSuffix = AfterSuffixLabel.Text
            ApplyonNlevel = False
            ApplyUptoNlevel = False
            ApplyLeafNodes = False
        ElseIf ApplyUptoRadio.Checked = True Then
            If UDApplyUpto.Value <= 0 Then
                UDApplyUpto.Value = 1
                MsgBox("The sub-folder level value must be at least 1.", MsgBoxStyle.Information, mVariables.GStr_MsgCap)
                Exit Sub
            End If
            ApplyUptoNlevel = True
            Subfolderlevel = UDApplyUpto.Value
            RevokeSuffix = UptoSuffixLabel.Text
            ApplyafterNlevel = False
            ApplyonNlevel = False
            ApplyLeafNodes = False
        ElseIf ApplyOnlyonRadio.Checked = True Then
            If UDApplyOnlyon.Value <= 0 Then
                UDApplyOnlyon.Value = 1
                MsgBox("The sub-folder level value must be at least 1.", MsgBoxStyle.Information, mVariables.GStr_MsgCap)
                Exit Sub
            End If
            ApplyonNlevel = True
            Subfolderlevel = UDApplyOnlyon.Value
            RevokeSuffix = OnlyonSuffixLabel.Text
            ApplyUptoNlevel = False
            ApplyafterNlevel = False
            ApplyLeafNodes = False
        ElseIf ApplyLeafRadio.Checked = True Then
            ' The leaf option has no spinner. Level is forced to 0, and RevokeSuffix is not
            ' assigned in this branch.
            ApplyLeafNodes = True
            ApplyonNlevel = False
            Subfolderlevel = 0
            ApplyUptoNlevel = False
            ApplyafterNlevel = False

        Else
            Subfolderlevel = 0
            ApplyonNlevel = False
            ApplyUptoNlevel = False
            ApplyafterNlevel = False
            ApplyLeafNodes = False

        End If
        ' DialogResult must be OK before Close, because FormClosing checks it to decide whether to
        ' write the option back.
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        ' The result is not OK here, so FormClosing returns early and the properties keep the
        ' values they had before the form opened.
        Me.Close()
    End Sub
    ''' <summary>
    ''' Only the checked option's spinner and suffix label stay editable. A radio's CheckedChanged
    ''' also fires when it becomes unchecked, which disables its pair again.
    ''' </summary>
    Private Sub ApplyUptoRadio_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ApplyUptoRadio.CheckedChanged
        If ApplyUptoRadio.Checked = True Then
            UDApplyUpto.Enabled = True
            UptoSuffixLabel.Enabled = True
        Else
            UDApplyUpto.Enabled = False
            UptoSuffixLabel.Enabled = False
        End If
    End Sub

    Private Sub ApplyOnlyonRadio_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ApplyOnlyonRadio.CheckedChanged
        If ApplyOnlyonRadio.Checked = True Then
            UDApplyOnlyon.Enabled = True
            OnlyonSuffixLabel.Enabled = True
        Else
            UDApplyOnlyon.Enabled = False
            OnlyonSuffixLabel.Enabled = False
        End If
    End Sub

    Private Sub ApplyAfterRadio_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ApplyAfterRadio.CheckedChanged
        If ApplyAfterRadio.Checked = True Then
            UDApplyafter.Enabled = True
            AfterSuffixLabel.Enabled = True
        Else
            UDApplyafter.Enabled = False
            AfterSuffixLabel.Enabled = False
        End If
    End Sub


    Private Sub ApplyLeafRadio_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ApplyLeafRadio.CheckedChanged
        If ApplyLeafRadio.Checked = True Then
            ApplyLeafRadio.Checked = True
        Else
            ApplyLeafRadio.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Computes the ordinal suffix. For 1 to 255 it keeps the last two digits and, unless they are
    ''' 11, 12 or 13, only the last digit. For example, 112 becomes 12 and gives "th", 23 becomes 3
    ''' and gives "rd", and 101 becomes 1 and gives "st". Values outside 1 to 255 skip this step, so
    ''' 0 gives "th".
    ''' </summary>
    Private Sub UDApplyOnlyon_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UDApplyOnlyon.ValueChanged
        Dim nummod As Int32 = Convert.ToInt32(UDApplyOnlyon.Value)
        If nummod > 0 And nummod <= 255 Then
            nummod = nummod Mod 100
            If (nummod = 11 Or nummod = 12 Or nummod = 13) = False Then
                nummod = nummod Mod 10
            End If
        End If
        If nummod = 1 Then
            OnlyonSuffixLabel.Text = "st"
        ElseIf nummod = 2 Then
            OnlyonSuffixLabel.Text = "nd"
        ElseIf nummod = 3 Then
            OnlyonSuffixLabel.Text = "rd"
        Else
            OnlyonSuffixLabel.Text = "th"
        End If
        ' All three spinners write this shared field, so it holds the suffix of whichever spinner
        ' changed last, not necessarily the checked option's.
        mSuffix = OnlyonSuffixLabel.Text
    End Sub

    ''' <summary>
    ''' Same ordinal rule as the only-on spinner, applied to the after-level spinner and its label.
    ''' </summary>
    Private Sub UDApplyafter_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UDApplyafter.ValueChanged
        Dim nummod As Int32 = Convert.ToInt32(UDApplyafter.Value)
        If nummod > 0 And nummod <= 255 Then
            nummod = nummod Mod 100
            If (nummod = 11 Or nummod = 12 Or nummod = 13) = False Then
                nummod = nummod Mod 10
            End If
        End If
        If nummod = 1 Then
            AfterSuffixLabel.Text = "st"
        ElseIf nummod = 2 Then
            AfterSuffixLabel.Text = "nd"
        ElseIf nummod = 3 Then
            AfterSuffixLabel.Text = "rd"
        Else
            AfterSuffixLabel.Text = "th"
        End If
        mSuffix = AfterSuffixLabel.Text
    End Sub

    ''' <summary>
    ''' Same ordinal rule again, for the up-to spinner and its label.
    ''' </summary>
    Private Sub UDApplyUpto_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UDApplyUpto.ValueChanged
        Dim nummod As Int32 = Convert.ToInt32(UDApplyUpto.Value)
        If nummod > 0 And nummod <= 255 Then
            nummod = nummod Mod 100
            If (nummod = 11 Or nummod = 12 Or nummod = 13) = False Then
                nummod = nummod Mod 10
            End If
        End If
        If nummod = 1 Then
            UptoSuffixLabel.Text = "st"
        ElseIf nummod = 2 Then
            UptoSuffixLabel.Text = "nd"
        ElseIf nummod = 3 Then
            UptoSuffixLabel.Text = "rd"
        Else
            UptoSuffixLabel.Text = "th"
        End If
        mSuffix = UptoSuffixLabel.Text
    End Sub

    ''' <summary>
    ''' Recomputes the suffix from Value whenever the spinner text changes, so the label follows
    ''' typed edits as well as arrow clicks.
    ''' </summary>
    Private Sub UDApplyOnlyon_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UDApplyOnlyon.TextChanged

        UDApplyOnlyon_ValueChanged(UDApplyOnlyon, New EventArgs())
    End Sub

    ''' <summary>
    ''' Same pattern as the only-on spinner: a text change recomputes the after-level suffix.
    ''' </summary>
    Private Sub UDApplyafter_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UDApplyafter.TextChanged

        UDApplyafter_ValueChanged(UDApplyafter, New EventArgs())
    End Sub

    ''' <summary>
    ''' Same pattern for the up-to spinner.
    ''' </summary>
    Private Sub UDApplyUpto_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UDApplyUpto.TextChanged
        UDApplyUpto_ValueChanged(UDApplyUpto, New EventArgs())
    End Sub
    ''' <summary>
    ''' Runs on every close, including Cancel and the title-bar button, but writes the checked
    ''' option back only when OK closed the form. It only sets the matching flag and never clears
    ''' the others; the clearing happens only in cmdOK_Click.
    ''' </summary>
    Private Sub frmFolderLevelSelection_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Covers closing through Cancel or the title-bar button, so those leave every property
        ' unchanged.
        If Me.DialogResult <> DialogResult.OK Then Exit Sub
        ' Sets the same flag and level that cmdOK_Click already set. RevokeSuffix is not written
        ' here.
        If ApplyUptoRadio.Checked Then
            ApplyUptoNlevel = True
            Subfolderlevel = UDApplyUpto.Value
        ElseIf ApplyOnlyonRadio.Checked Then
            ApplyonNlevel = True
            Subfolderlevel = UDApplyOnlyon.Value
        ElseIf ApplyAfterRadio.Checked Then
            ApplyafterNlevel = True
            Subfolderlevel = UDApplyafter.Value
        ElseIf ApplyLeafRadio.Checked Then
            ApplyLeafNodes = True
        End If
    End Sub
End Class
End Namespace
