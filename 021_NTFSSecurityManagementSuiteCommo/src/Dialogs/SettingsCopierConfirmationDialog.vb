' Dialog with three buttons for copying, moving or leaving settings. Each button stores a
' SettingsCopierConfirmationType, sets DialogResult and closes the form. The caller reads the
' choice from SettingsCopierConfirmationDialogResult. Copy and Move both return OK, so only the
' property tells them apart.
Imports System.Drawing
Imports System.Windows.Forms

Namespace Dialogs
	Public Class SettingsCopierConfirmationDialog
		''' <summary>
		''' Starts as LeaveAsIs, so closing the form without using a button still reports LeaveAsIs.
		''' </summary>
		Private m_ConfirmationType As SettingsCopierConfirmationType = SettingsCopierConfirmationType.LeaveAsIs

		Private Sub CopyButton_Click(sender As Object, e As EventArgs) Handles CopyButton.Click
			m_ConfirmationType = SettingsCopierConfirmationType.CopySettings
			Me.DialogResult = DialogResult.OK
			Close()
		End Sub

		Private Sub MoveButton_Click(sender As Object, e As EventArgs) Handles MoveButton.Click
			m_ConfirmationType = SettingsCopierConfirmationType.MoveSettings
			Me.DialogResult = DialogResult.OK
			Close()
		End Sub

		Private Sub CloseButton_Click(sender As Object, e As EventArgs) Handles CloseButton.Click
			m_ConfirmationType = SettingsCopierConfirmationType.LeaveAsIs
			Me.DialogResult = DialogResult.Cancel
			Close()
		End Sub

		Public ReadOnly Property SettingsCopierConfirmationDialogResult() As SettingsCopierConfirmationType
			Get
				Return m_ConfirmationType
			End Get
		End Property

		Public Sub New()
			InitializeComponent()
			Using questionIcon As New Icon(SystemIcons.Question, 16, 16)
				Me.QueryTypePictureBox.Image = questionIcon.ToBitmap()
			End Using

		End Sub
	End Class
End Namespace
