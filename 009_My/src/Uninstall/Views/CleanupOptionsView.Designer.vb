Namespace Uninstall.Views
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CleanupOptionsView
    Inherits Pelvera.Windows.Application.UI.FormView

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
        Me.DescriptionLabel = New System.Windows.Forms.Label
        Me.NoteLabel = New System.Windows.Forms.Label
        Me.UninstallOption = New System.Windows.Forms.RadioButton
        Me.CleanupFilesOption = New System.Windows.Forms.RadioButton
        Me.DeleteDatabaseOption = New System.Windows.Forms.CheckBox
        CType(Me.FormViewError, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.DescriptionLabel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.DescriptionLabel.Location = New System.Drawing.Point(60, 107)
        Me.DescriptionLabel.Name = "Label1"
        Me.DescriptionLabel.Size = New System.Drawing.Size(510, 31)
        Me.DescriptionLabel.TabIndex = 1
        Me.DescriptionLabel.Text = "Remove all application files and uninstall Contoso NTFS Security Management Suite " & _
            "application from the machine.  Also cleanup all scheduled tasks, log file, export" & _
            "ed files and other reports settings."
        '
        'Label2
        '
        Me.NoteLabel.AutoSize = True
        Me.NoteLabel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.NoteLabel.Location = New System.Drawing.Point(63, 55)
        Me.NoteLabel.Name = "Label2"
        Me.NoteLabel.Size = New System.Drawing.Size(494, 26)
        Me.NoteLabel.TabIndex = 7
        Me.NoteLabel.Text = "Remove all application files and uninstall Contoso NTFS Security Management Suite " & _
            "application from the " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "machine."
        '
        'UninstallNTFSAuditorOption
        '
        Me.UninstallOption.AutoSize = True
        Me.UninstallOption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UninstallOption.Location = New System.Drawing.Point(26, 35)
        Me.UninstallOption.Name = "UninstallNTFSAuditorOption"
        Me.UninstallOption.Size = New System.Drawing.Size(370, 17)
        Me.UninstallOption.TabIndex = 8
        Me.UninstallOption.TabStop = True
        Me.UninstallOption.Text = "Uninstall Contoso NTFS Security Management Suite application"
        Me.UninstallOption.UseVisualStyleBackColor = True
        '
        'CleanupWorkerFilesOption
        '
        Me.CleanupFilesOption.AutoSize = True
        Me.CleanupFilesOption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CleanupFilesOption.Location = New System.Drawing.Point(26, 87)
        Me.CleanupFilesOption.Name = "CleanupWorkerFilesOption"
        Me.CleanupFilesOption.Size = New System.Drawing.Size(555, 17)
        Me.CleanupFilesOption.TabIndex = 9
        Me.CleanupFilesOption.TabStop = True
        Me.CleanupFilesOption.Text = "Uninstall Contoso NTFS Security Management Suite application and cleanup applicati" & _
            "on settings"
        Me.CleanupFilesOption.UseVisualStyleBackColor = True
        '
        'CleanEntireDatabaseOption
        '
        Me.DeleteDatabaseOption.AutoSize = True
        Me.DeleteDatabaseOption.Location = New System.Drawing.Point(63, 143)
        Me.DeleteDatabaseOption.Name = "CleanEntireDatabaseOption"
        Me.DeleteDatabaseOption.Size = New System.Drawing.Size(332, 17)
        Me.DeleteDatabaseOption.TabIndex = 10
        Me.DeleteDatabaseOption.Text = "Delete entire Contoso NTFS Security Management Suite database"
        Me.DeleteDatabaseOption.UseVisualStyleBackColor = True
        '
        'CleanupOptionsView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.DeleteDatabaseOption)
        Me.Controls.Add(Me.CleanupFilesOption)
        Me.Controls.Add(Me.UninstallOption)
        Me.Controls.Add(Me.NoteLabel)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Description = "Cleaning up the information based on your selection"
        Me.Name = "CleanupOptionsView"
        Me.Size = New System.Drawing.Size(582, 247)
        Me.Title = "Cleanup Options"
        CType(Me.FormViewError, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents NoteLabel As System.Windows.Forms.Label
    Friend WithEvents UninstallOption As System.Windows.Forms.RadioButton
    Friend WithEvents CleanupFilesOption As System.Windows.Forms.RadioButton
    Friend WithEvents DeleteDatabaseOption As System.Windows.Forms.CheckBox

End Class
End Namespace
