Namespace NTFSSECURITYMANAGEMENTSUITE
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CustomView
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ExportGroup = New System.Windows.Forms.GroupBox()
        Me.BrowseButton = New System.Windows.Forms.Button()
        Me.TimestampedExportCheckBox = New System.Windows.Forms.CheckBox()
        Me.FileNameTextBox = New System.Windows.Forms.TextBox()
        Me.FileNameLabel = New System.Windows.Forms.Label()
        Me.ExportPathTextBox = New System.Windows.Forms.TextBox()
        Me.ExportPathLabel = New System.Windows.Forms.Label()
        Me.ExportDescriptionLabel = New System.Windows.Forms.Label()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.ExportGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'ExportGroup
        '
        Me.ExportGroup.Controls.Add(Me.BrowseButton)
        Me.ExportGroup.Controls.Add(Me.TimestampedExportCheckBox)
        Me.ExportGroup.Controls.Add(Me.FileNameTextBox)
        Me.ExportGroup.Controls.Add(Me.FileNameLabel)
        Me.ExportGroup.Controls.Add(Me.ExportPathTextBox)
        Me.ExportGroup.Controls.Add(Me.ExportPathLabel)
        Me.ExportGroup.Location = New System.Drawing.Point(0, 27)
        Me.ExportGroup.Name = "GroupBox1"
        Me.ExportGroup.Size = New System.Drawing.Size(318, 105)
        Me.ExportGroup.TabIndex = 0
        Me.ExportGroup.TabStop = False
        '
        'BrowseButton
        '
        Me.BrowseButton.Location = New System.Drawing.Point(285, 13)
        Me.BrowseButton.Name = "Button3"
        Me.BrowseButton.Size = New System.Drawing.Size(27, 20)
        Me.BrowseButton.TabIndex = 2
        Me.BrowseButton.Text = "..."
        Me.BrowseButton.UseVisualStyleBackColor = True
        '
        'TimestampedExportCheckBox
        '
        Me.TimestampedExportCheckBox.AutoSize = True
        Me.TimestampedExportCheckBox.Location = New System.Drawing.Point(15, 82)
        Me.TimestampedExportCheckBox.Name = "chkTimestampedexport"
        Me.TimestampedExportCheckBox.Size = New System.Drawing.Size(194, 17)
        Me.TimestampedExportCheckBox.TabIndex = 4
        Me.TimestampedExportCheckBox.Text = "Export to a &time -stamped sub-folder"
        Me.TimestampedExportCheckBox.UseVisualStyleBackColor = True
        '
        'FileNameTextBox
        '
        Me.FileNameTextBox.Location = New System.Drawing.Point(80, 42)
        Me.FileNameTextBox.Name = "txtfilename"
        Me.FileNameTextBox.Size = New System.Drawing.Size(199, 20)
        Me.FileNameTextBox.TabIndex = 3
        '
        'FileNameLabel
        '
        Me.FileNameLabel.AutoSize = True
        Me.FileNameLabel.Location = New System.Drawing.Point(12, 45)
        Me.FileNameLabel.Name = "lblfilename"
        Me.FileNameLabel.Size = New System.Drawing.Size(57, 13)
        Me.FileNameLabel.TabIndex = 2
        Me.FileNameLabel.Text = "File &Name:"
        '
        'ExportPathTextBox
        '
        Me.ExportPathTextBox.BackColor = System.Drawing.SystemColors.Window
        Me.ExportPathTextBox.Location = New System.Drawing.Point(80, 13)
        Me.ExportPathTextBox.Name = "txtexportpath"
        Me.ExportPathTextBox.ReadOnly = True
        Me.ExportPathTextBox.Size = New System.Drawing.Size(199, 20)
        Me.ExportPathTextBox.TabIndex = 1
        '
        'ExportPathLabel
        '
        Me.ExportPathLabel.AutoSize = True
        Me.ExportPathLabel.Location = New System.Drawing.Point(12, 16)
        Me.ExportPathLabel.Name = "lblexportpath"
        Me.ExportPathLabel.Size = New System.Drawing.Size(65, 13)
        Me.ExportPathLabel.TabIndex = 0
        Me.ExportPathLabel.Text = "E&xport Path:"
        '
        'ExportDescriptionLabel
        '
        Me.ExportDescriptionLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ExportDescriptionLabel.Location = New System.Drawing.Point(4, 9)
        Me.ExportDescriptionLabel.Name = "lblExportDescription"
        Me.ExportDescriptionLabel.Size = New System.Drawing.Size(308, 14)
        Me.ExportDescriptionLabel.TabIndex = 1
        Me.ExportDescriptionLabel.Text = "Select the export path,file name for the report to be exported"
        '
        'OkButton
        '
        Me.OkButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.OkButton.Location = New System.Drawing.Point(198, 143)
        Me.OkButton.Name = "cmdOk"
        Me.OkButton.Size = New System.Drawing.Size(54, 23)
        Me.OkButton.TabIndex = 5
        Me.OkButton.Text = "&OK"
        Me.OkButton.UseVisualStyleBackColor = True
        '
        'CancelButton
        '
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Location = New System.Drawing.Point(258, 143)
        Me.CancelButton.Name = "cmdCancel"
        Me.CancelButton.Size = New System.Drawing.Size(54, 23)
        Me.CancelButton.TabIndex = 6
        Me.CancelButton.Text = "&Cancel"
        Me.CancelButton.UseVisualStyleBackColor = True
        '
        'CustomView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(316, 170)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.ExportDescriptionLabel)
        Me.Controls.Add(Me.ExportGroup)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "CustomView"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Export"
        Me.ExportGroup.ResumeLayout(False)
        Me.ExportGroup.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ExportGroup As System.Windows.Forms.GroupBox
    Friend WithEvents ExportDescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents TimestampedExportCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents FileNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents FileNameLabel As System.Windows.Forms.Label
    Friend WithEvents ExportPathTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ExportPathLabel As System.Windows.Forms.Label
    Friend WithEvents BrowseButton As System.Windows.Forms.Button
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button

End Class
End Namespace
