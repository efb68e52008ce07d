Namespace NTFSSECURITYMANAGEMENTSUITE
''' <summary>
''' The inheritance choices the modify screen hands to PermissionAnalyser.Collect("ApplyselectedInheritanceoptions")
''' as PermissionManagerinfo.inheritanceoptions (0 copy, 1 remove, 3 allow; 2 leaves inheritance as it is).
''' </summary>
Public Enum InheritanceOptions
    CopyInher = 0
    removeExplicit = 1
    CancelDialog = 2
    Permissions = 3
End Enum

''' <summary>
''' Asked when inheritance is blocked on a folder: copy the inherited entries as explicit ones,
''' remove them, or cancel. The answer is written into ManagerSelectionInfoObject.
''' </summary>
Public Class frmInheritanceoptions
    Inherits System.Windows.Forms.Form

    Public Property ManagerSelectionInfoObject As NTFSSecurityManagementSuiteCommon.PermissionManagerinfo
    Private lblPrompt As New Label
    Private WithEvents cmdCopy As New Button
    Private WithEvents cmdRemove As New Button
    Private WithEvents cmdCancel As New Button

    Public Sub New()
        Text = "Inheritance Options"
        ClientSize = New Size(420, 130)
        StartPosition = FormStartPosition.CenterParent
        FormBorderStyle = FormBorderStyle.FixedDialog
        lblPrompt.Text = "Inheritable permissions from the parent will no longer apply to this object." & vbCrLf & _
                         "Copy them as explicit permissions, or remove them and keep only the explicit ones?"
        lblPrompt.SetBounds(10, 10, 400, 60)
        cmdCopy.Text = "&Copy" : cmdCopy.SetBounds(160, 90, 75, 25)
        cmdRemove.Text = "&Remove" : cmdRemove.SetBounds(245, 90, 75, 25)
        cmdCancel.Text = "Cancel" : cmdCancel.SetBounds(330, 90, 75, 25)
        Controls.AddRange(New Control() {lblPrompt, cmdCopy, cmdRemove, cmdCancel})
        CancelButton = cmdCancel
    End Sub

    Private Sub Choose(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCopy.Click, cmdRemove.Click, cmdCancel.Click
        If sender Is cmdCopy Then
            ManagerSelectionInfoObject.inheritanceoptions = InheritanceOptions.CopyInher
        ElseIf sender Is cmdRemove Then
            ManagerSelectionInfoObject.inheritanceoptions = InheritanceOptions.removeExplicit
        Else
            ManagerSelectionInfoObject.inheritanceoptions = InheritanceOptions.CancelDialog
            ManagerSelectionInfoObject.IsDialogCancelled = True
        End If
        Close()
    End Sub

    ''' <summary>Closing the dialog without a choice counts as Cancel.</summary>
    Private Sub OnLoad(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ManagerSelectionInfoObject.inheritanceoptions = InheritanceOptions.CancelDialog
    End Sub
End Class
End Namespace
