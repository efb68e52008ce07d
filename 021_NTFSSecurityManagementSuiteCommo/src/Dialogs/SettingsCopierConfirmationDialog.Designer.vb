Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Namespace Dialogs
	<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
	Partial Public Class SettingsCopierConfirmationDialog
		Inherits Form

		<System.Diagnostics.DebuggerNonUserCode()>
		Protected Overrides Sub Dispose(ByVal disposing As Boolean)
			Try
				If disposing AndAlso components IsNot Nothing Then
					components.Dispose()
				End If
			Finally
				MyBase.Dispose(disposing)
			End Try
		End Sub

		Private components As System.ComponentModel.IContainer

		<System.Diagnostics.DebuggerStepThrough()>
		Private Sub InitializeComponent()
			Me.CopyButton = New Button()
			Me.CloseButton = New Button()
			Me.QueryLabel = New Label()
			Me.MoveButton = New Button()
			Me.QueryTypePictureBox = New PictureBox()
			CType(Me.QueryTypePictureBox, ISupportInitialize).BeginInit()
			Me.SuspendLayout()
			' 
			' CopyButton
			' 
			Me.CopyButton.Anchor = AnchorStyles.None
			Me.CopyButton.Location = New Point(172, 47)
			Me.CopyButton.Name = "CopyButton"
			Me.CopyButton.Size = New Size(67, 23)
			Me.CopyButton.TabIndex = 0
			Me.CopyButton.Text = "&Copy"
			' 
			' CloseButton
			' 
			Me.CloseButton.Anchor = AnchorStyles.None
			Me.CloseButton.DialogResult = DialogResult.Cancel
			Me.CloseButton.Location = New Point(366, 47)
			Me.CloseButton.Name = "CloseButton"
			Me.CloseButton.Size = New Size(67, 23)
			Me.CloseButton.TabIndex = 1
			Me.CloseButton.Text = "C&lose"
			' 
			' QueryLabel
			' 
			Me.QueryLabel.Location = New Point(56, 9)
			Me.QueryLabel.Name = "QueryLabel"
			Me.QueryLabel.Size = New Size(576, 33)
			Me.QueryLabel.TabIndex = 1
			Me.QueryLabel.Text = "Do you want to Copy or Move all application settings and data from the old folder location to the new folder location? Click the appropriate button below. "
			' 
			' MoveButton
			' 
			Me.MoveButton.Anchor = AnchorStyles.None
			Me.MoveButton.Location = New Point(269, 47)
			Me.MoveButton.Name = "MoveButton"
			Me.MoveButton.Size = New Size(67, 23)
			Me.MoveButton.TabIndex = 2
			Me.MoveButton.Text = "&Move"
			' 
			' QueryTypePictureBox
			' 
			Me.QueryTypePictureBox.Location = New Point(12, 9)
			Me.QueryTypePictureBox.Name = "QueryTypePictureBox"
			Me.QueryTypePictureBox.Size = New Size(38, 37)
			Me.QueryTypePictureBox.TabIndex = 18
			Me.QueryTypePictureBox.TabStop = False
			' 
			' SettingsCopierConfirmationDialog
			' 
			Me.AcceptButton = Me.CopyButton
			Me.AutoScaleDimensions = New SizeF(6.0F, 13.0F)
			Me.AutoScaleMode = AutoScaleMode.Font
			Me.CancelButton = Me.CloseButton
			Me.ClientSize = New Size(636, 82)
			Me.Controls.Add(Me.MoveButton)
			Me.Controls.Add(Me.QueryTypePictureBox)
			Me.Controls.Add(Me.CopyButton)
			Me.Controls.Add(Me.QueryLabel)
			Me.Controls.Add(Me.CloseButton)
			Me.Font = New Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
			Me.FormBorderStyle = FormBorderStyle.FixedDialog
			Me.MaximizeBox = False
			Me.MinimizeBox = False
			Me.Name = "SettingsCopierConfirmationDialog"
			Me.ShowInTaskbar = False
			Me.StartPosition = FormStartPosition.CenterParent
			Me.Text = "Copy or Move data..."
			CType(Me.QueryTypePictureBox, ISupportInitialize).EndInit()
			Me.ResumeLayout(False)

		End Sub

		Friend WithEvents CopyButton As Button
		Friend WithEvents CloseButton As Button
		Friend WithEvents QueryLabel As Label
		Friend WithEvents MoveButton As Button
		Friend WithEvents QueryTypePictureBox As PictureBox
	End Class
End Namespace
