' Dialog that lets the user pick report fields from a checkable list. The caller sets Field to the
' candidate names and CustomFields to the current selection before showing it. On load, the list
' is filled and items whose bracketed names appear in CustomFields are pre-checked. OK requires at
' least one checked item, rewrites CustomFields as comma-separated bracketed names and returns
' DialogResult.OK. Cancel closes the dialog and sets FormClose. Unchecking "User/Group Name"
' forces three dependent fields to be unchecked.
Imports NTFSSecurityManagementSuiteCommon

Namespace NtfsSecurityReports
Friend Class FieldSelectionForm

#Region "Variables"

    ''' <summary>
    ''' The format written by OK is " [A], [B]", with a leading space and comma separators, and
    ''' Form_Load reads the same bracketed form back.
    ''' </summary>
    Private strCustomFields As String = String.Empty
    Private blnFormclose As Boolean = False
    Private lstField As New List(Of String)

#End Region

#Region "Properties"

    Public Property CustomFields() As String
        Get
            Return strCustomFields
        End Get
        Set(ByVal value As String)
            strCustomFields = value
        End Set
    End Property

    Public Property Field() As List(Of String)
        Get
            Return lstField
        End Get
        Set(ByVal value As List(Of String))
            lstField = value
        End Set
    End Property

    Public Property FormClose() As Boolean
        Get
            Return blnFormclose
        End Get
        Set(ByVal value As Boolean)
            blnFormclose = value
        End Set
    End Property

#End Region

#Region "Control Handlers"

    Private Sub CmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdCancel.Click
        Me.Close()

        ' FormClose is set only by this button, so a caller can read it after the dialog returns
        ' to tell Cancel apart from OK.
        FormClose = True
    End Sub

    Private Sub CmdClearAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdClearAll.Click
        If FieldList.Items.Count > 0 Then
            For Each objItem As ListViewItem In FieldList.Items
                objItem.Checked = False
            Next
        End If
    End Sub

    Private Sub CmdSelectAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdSelectAll.Click
        If FieldList.Items.Count > 0 Then
            For Each objItem As ListViewItem In FieldList.Items
                objItem.Checked = True
            Next
        End If
    End Sub

    Private Sub Form_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        'Fills the ListView of the field list
        If Field.Count <> 0 Then
            ' Items are added in list order. Field must therefore be set before the form loads,
            ' because Load runs once.
            For Each i As String In Field
                FieldList.Items.Add(i)
            Next
        End If

        If Not String.IsNullOrWhiteSpace(CustomFields) Then

            For Each itm As ListViewItem In Me.FieldList.Items
                ' The bracketed name is matched, so a name that appears inside a longer selected name
                ' (e.g. "Type" within "[Account Type]") is not checked.
                If CustomFields.Contains("[" & itm.Text & "]") Then
                    itm.Checked = True
                End If
            Next
        End If
    End Sub

    Private Sub frmBuiltinCustomView_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Me.Close()
    End Sub

    Private Sub CmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdOk.Click
        ' With nothing checked, the dialog stays open and DialogResult is left unchanged.
        If FieldList.CheckedItems.Count = 0 Then
            MessageBox.Show("Select at least one field.", mVariables.gstrCurrentModuleName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            Exit Sub
        End If

        CustomFields = ""

        For Each i As ListViewItem In FieldList.CheckedItems
            If CustomFields <> "" Then CustomFields &= ","
            ' For example, checking "Path" and then "Owner" gives " [Path], [Owner]", in the order
            ' of CheckedItems.
            CustomFields &= " [" & i.Text & "]"
        Next
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Runs on every check change, including changes made by Select All, Clear All and this handler
    ''' itself. Clearing items here raises ItemChecked again, which re-enters the handler, but
    ''' because it only clears items the repetition stops.
    ''' </summary>
    Private Sub LstFields_ItemChecked(ByVal sender As Object, ByVal e As System.EventArgs) Handles FieldList.ItemChecked
        Dim flaguser As Boolean = False
        Dim flagAccType As Boolean = False
        Dim flagUninstall As Boolean = False
        If FieldList.Items.Count > 0 Then

            For Each itmFields As ListViewItem In FieldList.Items
                ' The flag is set only if an item with exactly this text exists and is unchecked.
                ' Without such an item, nothing is cleared.
                If itmFields.Text = "User/Group Name" And itmFields.Checked = False Then
                    flaguser = True
                End If
            Next

        End If
        If flaguser = True Then
            For Each itmFields As ListViewItem In FieldList.Items
                ' These fields cannot stay checked while "User/Group Name" is unchecked, so
                ' checking one of them at that point is undone immediately.
                If itmFields.Text = "Account Type" Or itmFields.Text = "Type (Inherited & Explicit)" Or itmFields.Text = "Effective Permissions" Then
                    itmFields.Checked = False
                End If
            Next
        End If
    End Sub
#End Region

End Class
End Namespace
