Namespace NTFSSECURITYMANAGEMENTSUITE
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class HighlightErrors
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
        Me.OkButton = New System.Windows.Forms.Button
        Me.CancelButton = New System.Windows.Forms.Button
        Me.ErrorsListBox = New System.Windows.Forms.CheckedListBox
        Me.SelectionGroupBox = New System.Windows.Forms.GroupBox
        Me.SelectAllCheckBox = New System.Windows.Forms.CheckBox
        Me.HighlightTabs = New System.Windows.Forms.TabControl
        Me.ErrorsTabPage = New System.Windows.Forms.TabPage
        Me.HighlightTabs.SuspendLayout()
        Me.ErrorsTabPage.SuspendLayout()
        Me.SuspendLayout()
        '
        'OkButton
        '
        Me.OkButton.Location = New System.Drawing.Point(214, 110)
        Me.OkButton.Name = "cmdOK"
        Me.OkButton.Size = New System.Drawing.Size(75, 23)
        Me.OkButton.TabIndex = 3
        Me.OkButton.Text = "&OK"
        Me.OkButton.UseVisualStyleBackColor = True
        '
        'CancelButton
        '
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Location = New System.Drawing.Point(295, 110)
        Me.CancelButton.Name = "cmdCancel"
        Me.CancelButton.Size = New System.Drawing.Size(75, 23)
        Me.CancelButton.TabIndex = 4
        Me.CancelButton.Text = "&Cancel"
        Me.CancelButton.UseVisualStyleBackColor = True
        '
        'ErrorsListBox
        '
        Me.ErrorsListBox.CheckOnClick = True
        Me.ErrorsListBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ErrorsListBox.FormattingEnabled = True
        Me.ErrorsListBox.Items.AddRange(New Object() {"Access is denied", "The specified network name is no longer available", "The specified path, file name, or both are too long"})
        Me.ErrorsListBox.Location = New System.Drawing.Point(3, 3)
        Me.ErrorsListBox.Name = "chklbErrors"
        Me.ErrorsListBox.Size = New System.Drawing.Size(353, 68)
        Me.ErrorsListBox.TabIndex = 0
        '
        'SelectionGroupBox
        '
        Me.SelectionGroupBox.Location = New System.Drawing.Point(1, 107)
        Me.SelectionGroupBox.Name = "GroupBox1"
        Me.SelectionGroupBox.Size = New System.Drawing.Size(375, 2)
        Me.SelectionGroupBox.TabIndex = 5
        Me.SelectionGroupBox.TabStop = False
        '
        'SelectAllCheckBox
        '
        Me.SelectAllCheckBox.AutoSize = True
        Me.SelectAllCheckBox.Location = New System.Drawing.Point(3, 114)
        Me.SelectAllCheckBox.Name = "chkSelectAll"
        Me.SelectAllCheckBox.Size = New System.Drawing.Size(69, 17)
        Me.SelectAllCheckBox.TabIndex = 2
        Me.SelectAllCheckBox.Text = "&Select all"
        Me.SelectAllCheckBox.UseVisualStyleBackColor = True
        '
        'HighlightTabs
        '
        Me.HighlightTabs.Controls.Add(Me.ErrorsTabPage)
        Me.HighlightTabs.Location = New System.Drawing.Point(3, 4)
        Me.HighlightTabs.Name = "tbHighlightItems"
        Me.HighlightTabs.SelectedIndex = 0
        Me.HighlightTabs.Size = New System.Drawing.Size(367, 100)
        Me.HighlightTabs.TabIndex = 7
        '
        'ErrorsTabPage
        '
        Me.ErrorsTabPage.Controls.Add(Me.ErrorsListBox)
        Me.ErrorsTabPage.Location = New System.Drawing.Point(4, 22)
        Me.ErrorsTabPage.Name = "tbErrors"
        Me.ErrorsTabPage.Padding = New System.Windows.Forms.Padding(3)
        Me.ErrorsTabPage.Size = New System.Drawing.Size(359, 74)
        Me.ErrorsTabPage.TabIndex = 0
        Me.ErrorsTabPage.Text = "Errors"
        Me.ErrorsTabPage.UseVisualStyleBackColor = True
        '
        'HighlightErrors
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(373, 135)
        Me.Controls.Add(Me.HighlightTabs)
        Me.Controls.Add(Me.SelectAllCheckBox)
        Me.Controls.Add(Me.SelectionGroupBox)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.OkButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "HighlightData"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Error Details"
        Me.HighlightTabs.ResumeLayout(False)
        Me.ErrorsTabPage.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents ErrorsListBox As System.Windows.Forms.CheckedListBox
    Friend WithEvents SelectionGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents SelectAllCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents HighlightTabs As System.Windows.Forms.TabControl
    Friend WithEvents ErrorsTabPage As System.Windows.Forms.TabPage
End Class
End Namespace
