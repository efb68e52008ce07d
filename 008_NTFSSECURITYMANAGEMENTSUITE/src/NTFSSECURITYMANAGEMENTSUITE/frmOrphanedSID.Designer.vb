Namespace NTFSSECURITYMANAGEMENTSUITE
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOrphanedSID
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
        Me.OrphanedSidListView = New System.Windows.Forms.ListView()
        Me.SidColumnHeader = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.OkButton = New System.Windows.Forms.Button()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.InfoLabel = New System.Windows.Forms.Label()
        Me.SelectAllButton = New System.Windows.Forms.Button()
        Me.RefreshButton = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lstOrphanedSIDs
        '
        Me.OrphanedSidListView.CheckBoxes = True
        Me.OrphanedSidListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.SidColumnHeader})
        Me.OrphanedSidListView.Location = New System.Drawing.Point(12, 28)
        Me.OrphanedSidListView.Name = "lstOrphanedSIDs"
        Me.OrphanedSidListView.Size = New System.Drawing.Size(406, 159)
        Me.OrphanedSidListView.TabIndex = 0
        Me.OrphanedSidListView.UseCompatibleStateImageBehavior = False
        Me.OrphanedSidListView.View = System.Windows.Forms.View.Details
        '
        'SID
        '
        Me.SidColumnHeader.Text = "SID"
        Me.SidColumnHeader.Width = 470
        '
        'btnOk
        '
        Me.OkButton.Location = New System.Drawing.Point(260, 193)
        Me.OkButton.Name = "btnOk"
        Me.OkButton.Size = New System.Drawing.Size(75, 23)
        Me.OkButton.TabIndex = 1
        Me.OkButton.Text = "&OK"
        Me.OkButton.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.CancelButton.Location = New System.Drawing.Point(341, 193)
        Me.CancelButton.Name = "btnCancel"
        Me.CancelButton.Size = New System.Drawing.Size(75, 23)
        Me.CancelButton.TabIndex = 2
        Me.CancelButton.Text = "&Cancel"
        Me.CancelButton.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.InfoLabel.AutoSize = True
        Me.InfoLabel.Location = New System.Drawing.Point(9, 9)
        Me.InfoLabel.Name = "Label1"
        Me.InfoLabel.Size = New System.Drawing.Size(289, 13)
        Me.InfoLabel.TabIndex = 3
        Me.InfoLabel.Text = "Orphaned SIDs found in the selected shared folder(s)/file(s):"
        '
        'btnSelect
        '
        Me.SelectAllButton.Location = New System.Drawing.Point(12, 193)
        Me.SelectAllButton.Name = "btnSelect"
        Me.SelectAllButton.Size = New System.Drawing.Size(75, 23)
        Me.SelectAllButton.TabIndex = 4
        Me.SelectAllButton.Text = "&Select All"
        Me.SelectAllButton.UseVisualStyleBackColor = True
        '
        'btnRefresh
        '
        Me.RefreshButton.Location = New System.Drawing.Point(341, 2)
        Me.RefreshButton.Name = "btnRefresh"
        Me.RefreshButton.Size = New System.Drawing.Size(75, 23)
        Me.RefreshButton.TabIndex = 5
        Me.RefreshButton.Text = "&Refresh"
        Me.RefreshButton.UseVisualStyleBackColor = True
        '
        'frmOrphanedSID
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(429, 223)
        Me.Controls.Add(Me.RefreshButton)
        Me.Controls.Add(Me.SelectAllButton)
        Me.Controls.Add(Me.InfoLabel)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.OrphanedSidListView)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmOrphanedSID"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Select Orphaned SIDs..."
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents OrphanedSidListView As System.Windows.Forms.ListView
    Friend WithEvents SidColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents InfoLabel As System.Windows.Forms.Label
    Friend WithEvents SelectAllButton As System.Windows.Forms.Button
    Friend WithEvents RefreshButton As System.Windows.Forms.Button
End Class
End Namespace
