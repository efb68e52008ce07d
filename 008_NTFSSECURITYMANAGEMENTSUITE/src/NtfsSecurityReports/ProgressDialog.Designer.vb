Namespace NtfsSecurityReports
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ProgressDialog
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ProgressDialog))
        Me.CancelCommandButton = New System.Windows.Forms.Button
        Me.CurrentProcessLabel = New System.Windows.Forms.Label
        Me.OverallProcessLabel = New System.Windows.Forms.Label
        Me.ProgressIndicator = New System.Windows.Forms.ProgressBar
        Me.HiddenTextBox = New System.Windows.Forms.TextBox
        Me.OverallProcessDescription = New System.Windows.Forms.RichTextBox
        Me.txtCurrentProcessDescription = New System.Windows.Forms.RichTextBox
        Me.Picture1 = New System.Windows.Forms.PictureBox
        Me.CurrentProcessingDescription = New System.Windows.Forms.TextBox
        CType(Me.Picture1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.CancelCommandButton.Location = New System.Drawing.Point(108, 115)
        Me.CancelCommandButton.Name = "cmdCancel"
        Me.CancelCommandButton.Size = New System.Drawing.Size(75, 25)
        Me.CancelCommandButton.TabIndex = 0
        Me.CancelCommandButton.Text = "Cancel"
        Me.CancelCommandButton.UseMnemonic = False
        Me.CancelCommandButton.UseVisualStyleBackColor = True
        '
        'lblCurrentProcessDescription
        '
        Me.CurrentProcessLabel.Location = New System.Drawing.Point(15, 68)
        Me.CurrentProcessLabel.Name = "lblCurrentProcessDescription"
        Me.CurrentProcessLabel.Size = New System.Drawing.Size(271, 40)
        Me.CurrentProcessLabel.TabIndex = 2
        '
        'lblOverallProcessDescription
        '
        Me.OverallProcessLabel.Location = New System.Drawing.Point(44, 10)
        Me.OverallProcessLabel.Name = "lblOverallProcessDescription"
        Me.OverallProcessLabel.Size = New System.Drawing.Size(233, 59)
        Me.OverallProcessLabel.TabIndex = 1
        '
        'pbrProgress
        '
        Me.ProgressIndicator.Location = New System.Drawing.Point(11, 86)
        Me.ProgressIndicator.Name = "pbrProgress"
        Me.ProgressIndicator.Size = New System.Drawing.Size(255, 20)
        Me.ProgressIndicator.TabIndex = 6
        '
        'txtHidden
        '
        Me.HiddenTextBox.Location = New System.Drawing.Point(12, 132)
        Me.HiddenTextBox.Multiline = True
        Me.HiddenTextBox.Name = "txtHidden"
        Me.HiddenTextBox.Size = New System.Drawing.Size(75, 21)
        Me.HiddenTextBox.TabIndex = 6
        Me.HiddenTextBox.Visible = False
        '
        'txtOverallProcessDescription
        '
        Me.OverallProcessDescription.Location = New System.Drawing.Point(44, 14)
        Me.OverallProcessDescription.Name = "txtOverallProcessDescription"
        Me.OverallProcessDescription.Size = New System.Drawing.Size(207, 31)
        Me.OverallProcessDescription.TabIndex = 7
        Me.OverallProcessDescription.Text = ""
        '
        'txtCurrentProcessDescription
        '
        Me.txtCurrentProcessDescription.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCurrentProcessDescription.Location = New System.Drawing.Point(44, 70)
        Me.txtCurrentProcessDescription.Name = "txtCurrentProcessDescription"
        Me.txtCurrentProcessDescription.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.None
        Me.txtCurrentProcessDescription.Size = New System.Drawing.Size(19, 29)
        Me.txtCurrentProcessDescription.TabIndex = 8
        Me.txtCurrentProcessDescription.Text = ""
        '
        'Picture1
        '
        Me.Picture1.BackColor = System.Drawing.SystemColors.Control
        Me.Picture1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Picture1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Picture1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Picture1.Image = CType(resources.GetObject("Picture1.Image"), System.Drawing.Image)
        Me.Picture1.Location = New System.Drawing.Point(7, 8)
        Me.Picture1.Name = "Picture1"
        Me.Picture1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Picture1.Size = New System.Drawing.Size(33, 31)
        Me.Picture1.TabIndex = 9
        Me.Picture1.TabStop = False
        '
        'txtCurrentProcessingDescription
        '
        Me.CurrentProcessingDescription.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.CurrentProcessingDescription.Location = New System.Drawing.Point(7, 51)
        Me.CurrentProcessingDescription.Multiline = True
        Me.CurrentProcessingDescription.Name = "txtCurrentProcessingDescription"
        Me.CurrentProcessingDescription.ReadOnly = True
        Me.CurrentProcessingDescription.Size = New System.Drawing.Size(270, 58)
        Me.CurrentProcessingDescription.TabIndex = 10
        '
        'ProgressDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(280, 141)
        Me.ControlBox = False
        Me.Controls.Add(Me.CurrentProcessingDescription)
        Me.Controls.Add(Me.Picture1)
        Me.Controls.Add(Me.txtCurrentProcessDescription)
        Me.Controls.Add(Me.OverallProcessDescription)
        Me.Controls.Add(Me.HiddenTextBox)
        Me.Controls.Add(Me.ProgressIndicator)
        Me.Controls.Add(Me.OverallProcessLabel)
        Me.Controls.Add(Me.CurrentProcessLabel)
        Me.Controls.Add(Me.CancelCommandButton)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmProgressDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = " "
        CType(Me.Picture1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CancelCommandButton As System.Windows.Forms.Button
    Friend WithEvents CurrentProcessLabel As System.Windows.Forms.Label
    Friend WithEvents OverallProcessLabel As System.Windows.Forms.Label
    Friend WithEvents ProgressIndicator As System.Windows.Forms.ProgressBar
    Friend WithEvents HiddenTextBox As System.Windows.Forms.TextBox
    Friend WithEvents OverallProcessDescription As System.Windows.Forms.RichTextBox
    Public WithEvents txtCurrentProcessDescription As System.Windows.Forms.RichTextBox
    Public WithEvents Picture1 As System.Windows.Forms.PictureBox
    Friend WithEvents CurrentProcessingDescription As System.Windows.Forms.TextBox
End Class
End Namespace
