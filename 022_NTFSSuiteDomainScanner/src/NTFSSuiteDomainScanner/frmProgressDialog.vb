Namespace NTFSSuiteDomainScanner
''' <summary>
''' The progress window ProcessingDialog drives: it runs the collector's call-back once, when it is
''' first activated, and raises OnCancelClicked from its Cancel button.
''' </summary>
Public Class frmProgressDialog
    Inherits System.Windows.Forms.Form

    Public gProcessingInfo As ProcessingDialog
    Private blnActivated As Boolean

    Public Event OnCancelClicked()

    Public WithEvents lblOverallProcessDescription As New Label With {.Location = New Point(12, 12), .Size = New Size(360, 30)}
    Public WithEvents lblCurrentProcessDescription As New Label With {.Location = New Point(12, 46), .Size = New Size(360, 30)}
    Public WithEvents txtOverallProcessDescription As New RichTextBox With {.Visible = False}
    Public WithEvents txtCurrentProcessDescription As New RichTextBox With {.Visible = False}
    Public WithEvents txtHidden As New TextBox With {.Visible = False}
    Public WithEvents pbrProgress As New ProgressBar With {.Location = New Point(12, 82), .Size = New Size(360, 18)}
    Public WithEvents cmdCancel As New Button With {.Text = "Cancel", .Location = New Point(297, 110), .Size = New Size(75, 23)}

    Public Sub New()
        MyBase.New()
        Me.Name = "frmProgressDialog"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ControlBox = False
        Me.ShowInTaskbar = False
        Me.ClientSize = New Size(384, 145)
        Me.Controls.AddRange(New Control() {lblOverallProcessDescription, lblCurrentProcessDescription, txtOverallProcessDescription, txtCurrentProcessDescription, txtHidden, pbrProgress, cmdCancel})
    End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        RaiseEvent OnCancelClicked()
    End Sub

    Private Sub frmProgressDialog_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Load
        blnActivated = False
        If Not gProcessingInfo Is Nothing AndAlso Not String.IsNullOrEmpty(gProcessingInfo.DialogCaption) Then Me.Text = gProcessingInfo.DialogCaption
    End Sub

    ''' <summary>
    ''' The flag is set before the call, so activations raised while the collector pumps messages
    ''' do not start it again.
    ''' </summary>
    Private Sub frmProgressDialog_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Activated
        If Not blnActivated AndAlso Not gProcessingInfo Is Nothing Then
            blnActivated = True
            cmdCancel.Enabled = gProcessingInfo.CancelButtonEnabled
            Me.Refresh()
            System.Windows.Forms.Application.DoEvents()
            CallByName(gProcessingInfo.DataCollectorObject, gProcessingInfo.CallBackProcedureName, CallType.Method)
        End If
    End Sub

End Class
End Namespace
