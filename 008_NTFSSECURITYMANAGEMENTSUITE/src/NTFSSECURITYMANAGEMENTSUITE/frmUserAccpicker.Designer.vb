Namespace NTFSSECURITYMANAGEMENTSUITE
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmUserAccpicker
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
    Private components As System.ComponentModel.IContainer
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents AddDomainButton As System.Windows.Forms.Button
    Friend WithEvents ClearButton As System.Windows.Forms.Button
    Friend WithEvents FindButton As System.Windows.Forms.Button
    Friend WithEvents SearchTextBox As System.Windows.Forms.TextBox
    Friend WithEvents FindLabel As System.Windows.Forms.Label
    Public WithEvents tvwUserListServers As System.Windows.Forms.TreeView
    Friend WithEvents DescriptionPanel As System.Windows.Forms.Panel
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents Line1 As System.Windows.Forms.Label
    Friend WithEvents Line2 As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmUserAccpicker))
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.ClearButton = New System.Windows.Forms.Button()
        Me.SearchTextBox = New System.Windows.Forms.TextBox()
        Me.FindLabel = New System.Windows.Forms.Label()
        Me.tvwUserListServers = New System.Windows.Forms.TreeView()
        Me.AddDomainButton = New System.Windows.Forms.Button()
        Me.FindButton = New System.Windows.Forms.Button()
        Me.DescriptionPanel = New System.Windows.Forms.Panel()
        Me.DescriptionLabel = New System.Windows.Forms.Label()
        Me.Line1 = New System.Windows.Forms.Label()
        Me.Line2 = New System.Windows.Forms.Label()
        Me.DescriptionPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'CancelButton
        '
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Location = New System.Drawing.Point(374, 267)
        Me.CancelButton.Name = "cmdCancel"
        Me.CancelButton.Size = New System.Drawing.Size(65, 23)
        Me.CancelButton.TabIndex = 123
        Me.CancelButton.Text = "&Cancel"
        '
        'OkButton
        '
        Me.OkButton.Location = New System.Drawing.Point(303, 267)
        Me.OkButton.Name = "cmdOK"
        Me.OkButton.Size = New System.Drawing.Size(65, 23)
        Me.OkButton.TabIndex = 122
        Me.OkButton.Text = "&OK"
        '
        'ClearButton
        '
        Me.ClearButton.Location = New System.Drawing.Point(235, 267)
        Me.ClearButton.Name = "cmdClear"
        Me.ClearButton.Size = New System.Drawing.Size(44, 23)
        Me.ClearButton.TabIndex = 132
        Me.ClearButton.Text = "Cl&ear"
        Me.ClearButton.UseVisualStyleBackColor = True
        '
        'SearchTextBox
        '
        Me.SearchTextBox.Location = New System.Drawing.Point(42, 269)
        Me.SearchTextBox.Name = "txtSearch"
        Me.SearchTextBox.Size = New System.Drawing.Size(154, 20)
        Me.SearchTextBox.TabIndex = 130
        '
        'FindLabel
        '
        Me.FindLabel.AutoSize = True
        Me.FindLabel.Location = New System.Drawing.Point(7, 272)
        Me.FindLabel.Name = "lblFind"
        Me.FindLabel.Size = New System.Drawing.Size(30, 13)
        Me.FindLabel.TabIndex = 129
        Me.FindLabel.Text = "Find:"
        '
        'tvwUserListServers
        '
        Me.tvwUserListServers.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvwUserListServers.HideSelection = False
        Me.tvwUserListServers.Indent = 20
        Me.tvwUserListServers.ItemHeight = 20
        Me.tvwUserListServers.Location = New System.Drawing.Point(4, 75)
        Me.tvwUserListServers.Name = "tvwUserListServers"
        Me.tvwUserListServers.Size = New System.Drawing.Size(435, 180)
        Me.tvwUserListServers.TabIndex = 124
        '
        'AddDomainButton
        '
        Me.AddDomainButton.Image = CType(resources.GetObject("btnAddDom.Image"), System.Drawing.Image)
        Me.AddDomainButton.Location = New System.Drawing.Point(339, 48)
        Me.AddDomainButton.Name = "btnAddDom"
        Me.AddDomainButton.Size = New System.Drawing.Size(100, 23)
        Me.AddDomainButton.TabIndex = 133
        Me.AddDomainButton.Text = "Add &Domains"
        Me.AddDomainButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.AddDomainButton.UseVisualStyleBackColor = True
        '
        'FindButton
        '
        Me.FindButton.Image = CType(resources.GetObject("cmdFind.Image"), System.Drawing.Image)
        Me.FindButton.Location = New System.Drawing.Point(201, 265)
        Me.FindButton.Name = "cmdFind"
        Me.FindButton.Size = New System.Drawing.Size(29, 28)
        Me.FindButton.TabIndex = 131
        Me.FindButton.UseVisualStyleBackColor = True
        '
        'DescriptionPanel
        '
        Me.DescriptionPanel.BackColor = System.Drawing.Color.Transparent
        Me.DescriptionPanel.BackgroundImage = CType(resources.GetObject("pnlDesc.BackgroundImage"), System.Drawing.Image)
        Me.DescriptionPanel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.DescriptionPanel.Controls.Add(Me.DescriptionLabel)
        Me.DescriptionPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DescriptionPanel.Location = New System.Drawing.Point(0, 0)
        Me.DescriptionPanel.Name = "pnlDesc"
        Me.DescriptionPanel.Size = New System.Drawing.Size(444, 35)
        Me.DescriptionPanel.TabIndex = 194
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.DescriptionLabel.Font = New System.Drawing.Font("Segoe UI", 8.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DescriptionLabel.Location = New System.Drawing.Point(0, 6)
        Me.DescriptionLabel.Name = "lblDesc"
        Me.DescriptionLabel.Size = New System.Drawing.Size(444, 29)
        Me.DescriptionLabel.TabIndex = 180
        Me.DescriptionLabel.Text = "View and Select User Accounts available from computers displayed below."
        '
        'Line1
        '
        Me.Line1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Line1.Location = New System.Drawing.Point(1, 41)
        Me.Line1.Name = "line1"
        Me.Line1.Size = New System.Drawing.Size(442, 2)
        Me.Line1.TabIndex = 195
        '
        'Line2
        '
        Me.Line2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Line2.Location = New System.Drawing.Point(1, 260)
        Me.Line2.Name = "line2"
        Me.Line2.Size = New System.Drawing.Size(442, 2)
        Me.Line2.TabIndex = 196
        '
        'frmUserAccpicker
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(444, 297)
        Me.Controls.Add(Me.Line2)
        Me.Controls.Add(Me.Line1)
        Me.Controls.Add(Me.DescriptionPanel)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.AddDomainButton)
        Me.Controls.Add(Me.ClearButton)
        Me.Controls.Add(Me.FindButton)
        Me.Controls.Add(Me.SearchTextBox)
        Me.Controls.Add(Me.FindLabel)
        Me.Controls.Add(Me.tvwUserListServers)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmUserAccpicker"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Select User Account(s)"
        Me.DescriptionPanel.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region
End Class
End Namespace
