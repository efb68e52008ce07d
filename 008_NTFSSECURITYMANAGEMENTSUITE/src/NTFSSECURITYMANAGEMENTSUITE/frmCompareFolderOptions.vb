' A dialog that asks which folder depth a comparison should cover: after, up to, or only at a
' chosen sub-folder level, or leaf folders only. Each radio button enables its own up/down control
' and the ordinal suffix label beside it. The up/down change events recompute that "st/nd/rd/th"
' suffix. OK checks the chosen level, sets one mode flag, clears the others and stores the level
' and suffix in public properties before closing. FormClosing then runs on every close and copies
' the checked option into the properties again, so callers read the properties after the dialog
' closes.
Option Strict Off
Option Explicit On

Imports NTFSSecurityManagementSuiteCommon

Namespace NTFSSECURITYMANAGEMENTSUITE
Public Class frmCompareFolderOptions

    ''' <summary>
    ''' Backing fields for the public properties below, which callers read once the dialog has
    ''' closed.
    ''' </summary>
    Private _compareonNlevel As Boolean = False
    Private _compareUptoNlevel As Boolean = False
    Private _compareafterNlevel As Boolean = False
    Private _comparelevel As Boolean = False
    Private _compareLeafNodes As Boolean = False
    ''' <summary>
    ''' At least 1 for the three level modes after OK, and 0 for leaf nodes.
    ''' </summary>
    Private _subfolderlevel As Integer = 0
    Private _replacesuffix As Integer = 0
    Private _replacesuffixvalue As String = String.Empty

    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click

        ' The branches below test the options in the order after, up to, only-on and leaf, so if
        ' more than one were checked the first of these would win.
        If Not CompareLeafNodesRadio.Checked And Not rdoCompareUpto.Checked And Not CompareOnlyOnRadio.Checked And Not CompareAfterRadio.Checked Then
            MsgBox("Select at least one folder level option", MsgBoxStyle.Information, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
            Exit Sub
        End If

        If CompareAfterRadio.Checked Then
            ' A level of 0 or below is reset to 1, which also fires ValueChanged and changes the
            ' suffix to "st". The dialog then stays open so the user can confirm.
            If UDAfter.Value <= 0 Then
                UDAfter.Value = 1
                MsgBox("The sub-folder level value must be at least 1.", MsgBoxStyle.Information, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                Exit Sub
            End If
            CompareafterNlevel = True
            Subfolderlevel = Convert.ToInt32(UDAfter.Value)
            ReplaceSuffix = AfterSuffixLabel.Text

            ' The other mode flags are cleared so that exactly one is true on return, whatever the
            ' caller set through the public setters before showing the form.
            CompareonNlevel = False
            CompareUptoNlevel = False
            CompareLeafNodes = False

        ElseIf rdoCompareUpto.Checked Then

            If UDApplyUpto.Value <= 0 Then
                UDApplyUpto.Value = 1
                MsgBox("The sub-folder level value must be at least 1.", MsgBoxStyle.Information, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                Exit Sub
            End If
            CompareUptoNlevel = True
            Subfolderlevel = Convert.ToInt32(UDApplyUpto.Value)
            ReplaceSuffix = UptoSuffixLabel.Text


            CompareafterNlevel = False
            CompareonNlevel = False
            CompareLeafNodes = False

        ElseIf CompareOnlyOnRadio.Checked Then

            If UDOnlyOn.Value <= 0 Then
                UDOnlyOn.Value = 1
                MsgBox("The sub-folder level value must be at least 1.", MsgBoxStyle.Information, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                Exit Sub
            End If
            CompareonNlevel = True

            Subfolderlevel = Convert.ToInt32(UDOnlyOn.Value)
            ReplaceSuffix = OnlyOnSuffixLabel.Text

            CompareUptoNlevel = False
            CompareafterNlevel = False
            CompareLeafNodes = False

        ElseIf CompareLeafNodesRadio.Checked Then

            CompareLeafNodes = True

            CompareonNlevel = False
            ' Leaf-node comparison uses no depth, so the level is 0 and the suffix is empty.
            Subfolderlevel = 0
            ReplaceSuffix = String.Empty
            CompareUptoNlevel = False
            CompareafterNlevel = False
        Else
            Subfolderlevel = 0
            CompareonNlevel = False
            CompareUptoNlevel = False
            CompareafterNlevel = False
            CompareLeafNodes = False
        End If
        ' OK reports OK to the caller; Cancel and the title-bar close report Cancel.
        Me.DialogResult = DialogResult.OK
        Me.Close()

    End Sub

    ''' <summary>
    ''' Closing still raises FormClosing, which writes the checked option's flag and level into the
    ''' properties even though the user cancelled.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' CheckedChanged fires both on the radio that gains the check and on the one that loses it.
    ''' Each handler therefore disables its own controls when unchecked, which leaves only the
    ''' selected option's up/down and label enabled.
    ''' </summary>
    Private Sub rdoCompareafter_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CompareAfterRadio.CheckedChanged
        If CompareAfterRadio.Checked = True Then
            UDAfter.Enabled = True
            AfterSuffixLabel.Enabled = True
        Else
            UDAfter.Enabled = False
            AfterSuffixLabel.Enabled = False
        End If
    End Sub

    Private Sub rdoCompareonlyon_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CompareOnlyOnRadio.CheckedChanged
        If CompareOnlyOnRadio.Checked = True Then
            UDOnlyOn.Enabled = True
            OnlyOnSuffixLabel.Enabled = True
        Else
            UDOnlyOn.Enabled = False
            OnlyOnSuffixLabel.Enabled = False
        End If
    End Sub

    Private Sub rdoCompareUpto_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles rdoCompareUpto.CheckedChanged
        If rdoCompareUpto.Checked = True Then
            UDApplyUpto.Enabled = True
            UptoSuffixLabel.Enabled = True
        Else
            UDApplyUpto.Enabled = False
            UptoSuffixLabel.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Derives the English ordinal suffix from the last two digits. The teens 11 to 13 keep "th",
    ''' and other values use the last digit. For example, 21 becomes 21 mod 100 = 21, then mod 10 =
    ''' 1, giving "st"; 112 becomes 12, which is kept, giving "th"; 103 becomes 3, giving "rd".
    ''' Values of 0 or below, or above 255, skip the reduction and get "th".
    ''' </summary>
    Private Sub UDApplyUpto_ValueChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles UDApplyUpto.ValueChanged

        Dim i As Integer = 0
        i = Convert.ToInt32(Me.UDApplyUpto.Value)
        If i > 0 And i <= 255 Then
            i = i Mod 100
            If Not (i = 11 Or i = 12 Or i = 13) Then
                i = i Mod 10
            End If
        End If
        If i = 1 Then
            UptoSuffixLabel.Text = "st"

        ElseIf i = 2 Then
            UptoSuffixLabel.Text = "nd"
        ElseIf i = 3 Then
            UptoSuffixLabel.Text = "rd"
        Else
            UptoSuffixLabel.Text = "th"
        End If

        ' The shared suffix field is written by whichever up/down changed last, until OK sets it
        ' to the selected option's suffix.
        _replacesuffixvalue = UptoSuffixLabel.Text
    End Sub

    ''' <summary>
    ''' Uses the same suffix rule as UDApplyUpto_ValueChanged, here for the "only on" level.
    ''' </summary>
    Private Sub UDOnlyOn_ValueChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles UDOnlyOn.ValueChanged
        Dim i As Integer = 0
        i = Convert.ToInt32(Me.UDOnlyOn.Value)
        If i > 0 And i <= 255 Then
            i = i Mod 100
            If Not (i = 11 Or i = 12 Or i = 13) Then
                i = i Mod 10
            End If
        End If
        If i = 1 Then
            OnlyOnSuffixLabel.Text = "st"

        ElseIf i = 2 Then
            OnlyOnSuffixLabel.Text = "nd"
        ElseIf i = 3 Then
            OnlyOnSuffixLabel.Text = "rd"
        Else
            OnlyOnSuffixLabel.Text = "th"
        End If
        _replacesuffixvalue = OnlyOnSuffixLabel.Text
    End Sub

    ''' <summary>
    ''' Uses the same suffix rule again, here for the "after" level.
    ''' </summary>
    Private Sub UDAfter_ValueChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles UDAfter.ValueChanged
        Dim i As Integer = 0
        i = Convert.ToInt32(Me.UDAfter.Value)
        If i > 0 And i <= 255 Then
            i = i Mod 100
            If Not (i = 11 Or i = 12 Or i = 13) Then
                i = i Mod 10
            End If
        End If
        If i = 1 Then
            AfterSuffixLabel.Text = "st"

        ElseIf i = 2 Then
            AfterSuffixLabel.Text = "nd"
        ElseIf i = 3 Then
            AfterSuffixLabel.Text = "rd"
        Else
            AfterSuffixLabel.Text = "th"
        End If

        _replacesuffixvalue = AfterSuffixLabel.Text
    End Sub

    ''' <summary>
    ''' Reruns the suffix computation when the text is edited directly, so the label follows typed
    ''' digits as well as arrow clicks.
    ''' </summary>
    Private Sub UDOnlyOn_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles UDOnlyOn.TextChanged

        Call UDOnlyOn_ValueChanged(UDOnlyOn, New System.EventArgs())

    End Sub

    Private Sub UDAfter_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles UDAfter.TextChanged

        Call UDAfter_ValueChanged(UDAfter, New System.EventArgs())

    End Sub

    Private Sub UDApplyUpto_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles UDApplyUpto.TextChanged

        Call UDApplyUpto_ValueChanged(UDApplyUpto, New System.EventArgs())

    End Sub

    ''' <summary>
    ''' Runs after OK, after Cancel and after the title-bar close. It sets the checked option's flag
    ''' to true and takes the level from its up/down, without clearing the other flags or checking
    ''' the level, and it does not touch ReplaceSuffix. After OK it repeats what cmdOK_Click already
    ''' stored.
    ''' </summary>
    Private Sub frmCompareFolderOptions_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        If (rdoCompareUpto.Checked) Then
            CompareUptoNlevel = True
            Subfolderlevel = Convert.ToInt32(UDApplyUpto.Value)
        ElseIf (CompareOnlyOnRadio.Checked) Then
            CompareonNlevel = True
            Subfolderlevel = Convert.ToInt32(UDOnlyOn.Value)
        ElseIf (CompareAfterRadio.Checked) Then
            CompareafterNlevel = True
            Subfolderlevel = Convert.ToInt32(UDAfter.Value)
        ElseIf CompareLeafNodesRadio.Checked Then
            CompareLeafNodes = True
        End If

    End Sub

    ''' <summary>
    ''' Set to true by OK or FormClosing when the leaf-folder option is chosen.
    ''' </summary>
    Public Property CompareLeafNodes As Boolean
        Get
            Return _compareLeafNodes
        End Get
        Set(value As Boolean)
            _compareLeafNodes = value
        End Set
    End Property

    ''' <summary>
    ''' Read from the selected up/down as a whole number, using Convert.ToInt32 on its Decimal
    ''' value.
    ''' </summary>
    Public Property Subfolderlevel As Integer
        Get
            Return _subfolderlevel
        End Get
        Set(ByVal value As Integer)
            _subfolderlevel = value
        End Set
    End Property

    Public Property IncludeLevels As Boolean
        Get
            IncludeLevels = _comparelevel
        End Get
        Set(ByVal Value As Boolean)
            _comparelevel = Value
        End Set
    End Property

    Public Property CompareonNlevel As Boolean
        Get
            ' The getter returns through assignment to the property name, which is Visual Basic's
            ' implicit return value; the getters below do the same.
            CompareonNlevel = _compareonNlevel
        End Get
        Set(ByVal Value As Boolean)
            _compareonNlevel = Value
        End Set
    End Property

    ''' <summary>
    ''' When true after OK, no other mode flag is true and Subfolderlevel is at least 1.
    ''' </summary>
    Public Property CompareUptoNlevel As Boolean
        Get
            CompareUptoNlevel = _compareUptoNlevel
        End Get
        Set(ByVal Value As Boolean)
            _compareUptoNlevel = Value
        End Set
    End Property

    ''' <summary>
    ''' When true after OK, no other mode flag is true and Subfolderlevel is at least 1.
    ''' </summary>
    Public Property CompareafterNlevel As Boolean
        Get
            CompareafterNlevel = _compareafterNlevel
        End Get
        Set(ByVal Value As Boolean)
            _compareafterNlevel = Value
        End Set
    End Property

    ''' <summary>
    ''' Holds the suffix text last shown next to any of the three up/downs, and after OK the selected
    ''' option's. It is empty until one of them raises a change event.
    ''' </summary>
    Public Property ReplaceSuffix As String
        Get
            Return _replacesuffixvalue
        End Get
        Set(value As String)
            _replacesuffixvalue = value
        End Set
    End Property
End Class
End Namespace
