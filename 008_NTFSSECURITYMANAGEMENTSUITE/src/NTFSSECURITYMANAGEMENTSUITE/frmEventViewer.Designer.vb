Namespace NTFSSECURITYMANAGEMENTSUITE
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEventViewer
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEventViewer))
        Me.MainPanel = New System.Windows.Forms.Panel()
        Me.DescriptionTextBox = New System.Windows.Forms.RichTextBox()
        Me.EventViewerText = New System.Windows.Forms.RichTextBox()
        Me.CloseButton = New System.Windows.Forms.Button()
        Me.ServiceLabel = New System.Windows.Forms.Label()
        Me.StatusLabel = New System.Windows.Forms.Label()
        Me.ServiceNameTextBox = New System.Windows.Forms.TextBox()
        Me.StatusTextBox = New System.Windows.Forms.TextBox()
        Me.DescriptionLabel = New System.Windows.Forms.Label()
        Me.DividerLabel = New System.Windows.Forms.Label()
        Me.DescriptionInput = New System.Windows.Forms.RichTextBox()
        Me.MainPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainPanel
        '
        Me.MainPanel.Controls.Add(Me.DescriptionTextBox)
        Me.MainPanel.Controls.Add(Me.EventViewerText)
        Me.MainPanel.Location = New System.Drawing.Point(3, 101)
        Me.MainPanel.Name = "pnlMain"
        Me.MainPanel.Size = New System.Drawing.Size(462, 358)
        Me.MainPanel.TabIndex = 0
        '
        'DescriptionTextBox
        '
        Me.DescriptionTextBox.Location = New System.Drawing.Point(109, -65)
        Me.DescriptionTextBox.Name = "rtbDesc"
        Me.DescriptionTextBox.ReadOnly = True
        Me.DescriptionTextBox.Size = New System.Drawing.Size(331, 29)
        Me.DescriptionTextBox.TabIndex = 8
        Me.DescriptionTextBox.Text = ""
        '
        'EventViewerText
        '
        Me.EventViewerText.BackColor = System.Drawing.SystemColors.Info
        Me.EventViewerText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EventViewerText.Location = New System.Drawing.Point(0, 0)
        Me.EventViewerText.Name = "rtxtEventVwr"
        Me.EventViewerText.Size = New System.Drawing.Size(462, 358)
        Me.EventViewerText.TabIndex = 7
        Me.EventViewerText.Text = ""
        '
        'CloseButton
        '
        Me.CloseButton.Location = New System.Drawing.Point(390, 472)
        Me.CloseButton.Name = "btnClose"
        Me.CloseButton.Size = New System.Drawing.Size(75, 23)
        Me.CloseButton.TabIndex = 8
        Me.CloseButton.Text = "&Close"
        Me.CloseButton.UseVisualStyleBackColor = True
        '
        'ServiceLabel
        '
        Me.ServiceLabel.AutoSize = True
        Me.ServiceLabel.Location = New System.Drawing.Point(4, 7)
        Me.ServiceLabel.Name = "lblService"
        Me.ServiceLabel.Size = New System.Drawing.Size(77, 13)
        Me.ServiceLabel.TabIndex = 1
        Me.ServiceLabel.Text = "Service Name:"
        '
        'StatusLabel
        '
        Me.StatusLabel.AutoSize = True
        Me.StatusLabel.Location = New System.Drawing.Point(5, 74)
        Me.StatusLabel.Name = "lblStatus"
        Me.StatusLabel.Size = New System.Drawing.Size(79, 13)
        Me.StatusLabel.TabIndex = 3
        Me.StatusLabel.Text = "Service Status:"
        '
        'ServiceNameTextBox
        '
        Me.ServiceNameTextBox.Location = New System.Drawing.Point(110, 7)
        Me.ServiceNameTextBox.Name = "txtServerName"
        Me.ServiceNameTextBox.ReadOnly = True
        Me.ServiceNameTextBox.Size = New System.Drawing.Size(334, 20)
        Me.ServiceNameTextBox.TabIndex = 4
        Me.ServiceNameTextBox.Text = "NTFS Listener Service"
        '
        'StatusTextBox
        '
        Me.StatusTextBox.Location = New System.Drawing.Point(111, 74)
        Me.StatusTextBox.Name = "txtStatus"
        Me.StatusTextBox.ReadOnly = True
        Me.StatusTextBox.Size = New System.Drawing.Size(332, 20)
        Me.StatusTextBox.TabIndex = 6
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.AutoSize = True
        Me.DescriptionLabel.Location = New System.Drawing.Point(5, 38)
        Me.DescriptionLabel.Name = "lblDesc"
        Me.DescriptionLabel.Size = New System.Drawing.Size(102, 13)
        Me.DescriptionLabel.TabIndex = 2
        Me.DescriptionLabel.Text = "Service Description:"
        '
        'DividerLabel
        '
        Me.DividerLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.DividerLabel.Location = New System.Drawing.Point(3, 465)
        Me.DividerLabel.Name = "lblline"
        Me.DividerLabel.Size = New System.Drawing.Size(465, 2)
        Me.DividerLabel.TabIndex = 0
        '
        'DescriptionInput
        '
        Me.DescriptionInput.BackColor = System.Drawing.SystemColors.Control
        Me.DescriptionInput.Location = New System.Drawing.Point(110, 33)
        Me.DescriptionInput.Name = "rTxtDescription"
        Me.DescriptionInput.ReadOnly = True
        Me.DescriptionInput.Size = New System.Drawing.Size(333, 35)
        Me.DescriptionInput.TabIndex = 5
        Me.DescriptionInput.Text = "Listens to the security event logs of subscribed hosts defined in NTFS Change Aud" & _
    "itor."
        '
        'frmEventViewer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(469, 502)
        Me.Controls.Add(Me.DescriptionInput)
        Me.Controls.Add(Me.DividerLabel)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.StatusTextBox)
        Me.Controls.Add(Me.ServiceNameTextBox)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.ServiceLabel)
        Me.Controls.Add(Me.CloseButton)
        Me.Controls.Add(Me.MainPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmEventViewer"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Live Monitor"
        Me.MainPanel.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MainPanel As System.Windows.Forms.Panel
    Friend WithEvents EventViewerText As System.Windows.Forms.RichTextBox
    Friend WithEvents CloseButton As System.Windows.Forms.Button
    Friend WithEvents ServiceLabel As System.Windows.Forms.Label
    Friend WithEvents StatusLabel As System.Windows.Forms.Label
    Friend WithEvents ServiceNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents StatusTextBox As System.Windows.Forms.TextBox
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents DescriptionTextBox As System.Windows.Forms.RichTextBox
    Friend WithEvents DividerLabel As System.Windows.Forms.Label
    Friend WithEvents DescriptionInput As System.Windows.Forms.RichTextBox
End Class
End Namespace
