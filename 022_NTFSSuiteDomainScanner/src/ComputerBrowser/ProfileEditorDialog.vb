Imports NTFSSecurityManagementSuiteCommon

Namespace ComputerBrowser
''' <summary>
''' Creates or edits a computer scan profile: its name and the computers picked in the computer
''' browser ("DOMAIN\COMPUTER" rows). OK saves it through the ScanProfile and hands it back as the
''' applied profile.
''' </summary>
Public Class ProfileEditorDialog
    Inherits System.Windows.Forms.Form

    Public Property creationDisposition As mVariables.ScanProfileCreationDispositionEnum = mVariables.ScanProfileCreationDispositionEnum.spDispositionCreateNew
    Public Property AppPath As String = String.Empty
    Public Property ProfileName As String = String.Empty
    Public Property ErrorLogFileName As String = String.Empty
    Public Property Flags As Integer
    Public Property ProfileObject As NTFSSuiteDomainScanner.ScanProfile

    Private txtProfileName As New TextBox With {.Location = New Point(100, 12), .Size = New Size(300, 20)}
    Private WithEvents grdComputers As New DataGridView With {.Location = New Point(12, 44), .Size = New Size(388, 220), .AllowUserToAddRows = False, .RowHeadersVisible = False, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}
    Private WithEvents cmdBrowse As New Button With {.Text = "Browse...", .Location = New Point(12, 274)}
    Private WithEvents cmdOK As New Button With {.Text = "OK", .Location = New Point(244, 274)}
    Private WithEvents cmdCancel As New Button With {.Text = "Cancel", .Location = New Point(325, 274), .DialogResult = DialogResult.Cancel}

    Public Sub New()
        MyBase.New()
        Me.Name = "ProfileEditorDialog"
        Me.Text = MsgBoxCaption
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Size(412, 309)
        Me.CancelButton = cmdCancel
        grdComputers.Columns.Add("colComputer", "Computer")
        grdComputers.Columns.Add(New DataGridViewLinkColumn With {.Name = "colRemove", .HeaderText = "", .Width = 60})
        Me.Controls.AddRange(New Control() {New Label With {.Text = "Profile name:", .Location = New Point(12, 15), .AutoSize = True}, txtProfileName, grdComputers, cmdBrowse, cmdOK, cmdCancel})
    End Sub

    Private Sub ProfileEditorDialog_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ProfileObject.DialogResult = mVariables.ScanProfileDialogResultEnum.spDialogResultCancel
        txtProfileName.Text = ProfileName
        If creationDisposition = mVariables.ScanProfileCreationDispositionEnum.spDispositionEditExisting Then
            txtProfileName.ReadOnly = True
            Dim varDomains As Object = Nothing
            Dim varCount As Object = Nothing
            If ProfileObject.GetProfileDomainList(ProfileName, varDomains, varCount) AndAlso varDomains IsNot Nothing Then
                For Each strDomain As String In varDomains
                    Dim varComputers As Object = Nothing
                    If ProfileObject.GetProfileComputerList(ProfileName, strDomain, varComputers, varCount) AndAlso varComputers IsNot Nothing Then
                        For Each strComputer As String In varComputers
                            grdComputers.Rows.Add(UCase(strDomain & "\" & strComputer), "Remove")
                        Next
                    End If
                Next
            End If
        End If
    End Sub

    Private Sub cmdBrowse_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdBrowse.Click
        Using frm As New BrowseComputersForm
            frm.ProfileObject = ProfileObject
            frm.ProfileName = txtProfileName.Text
            frm.AppPath = AppPath
            frm.ErrorLogFileName = ErrorLogFileName
            frm.SourceComputerGridView = grdComputers
            frm.ShowDialog(Me)
        End Using
    End Sub

    Private Sub grdComputers_CellContentClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles grdComputers.CellContentClick
        If e.RowIndex >= 0 AndAlso e.ColumnIndex = 1 Then grdComputers.Rows.RemoveAt(e.RowIndex)
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        Dim strName As String = Trim(txtProfileName.Text)
        If strName = "" OrElse grdComputers.Rows.Count = 0 Then
            MsgBox("Enter a profile name and select at least one computer.", MsgBoxStyle.Exclamation, MsgBoxCaption)
            Exit Sub
        End If
        Dim lstComputers As New List(Of String)
        For Each objRow As DataGridViewRow In grdComputers.Rows
            lstComputers.Add(CStr(objRow.Cells(0).Value))
        Next
        If ProfileObject.SaveProfile(strName, lstComputers) Then
            ProfileObject.ApplyProfile(strName, mVariables.ScanProfileTypeEnum.spTypeSelectedComputerList, True, 0)
            ProfileObject.DialogResult = mVariables.ScanProfileDialogResultEnum.spDialogResultApply
            Me.DialogResult = DialogResult.OK
        End If
    End Sub

End Class
End Namespace
