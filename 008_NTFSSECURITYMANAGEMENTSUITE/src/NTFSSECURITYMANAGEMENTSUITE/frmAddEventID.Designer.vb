Namespace NTFSSECURITYMANAGEMENTSUITE
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAddEventID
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAddEventID))
        Me.EventsLabel = New System.Windows.Forms.Label()
        Me.InputErrorProvider = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.SendMailCheckBox = New System.Windows.Forms.CheckBox()
        Me.DescriptionLabel = New System.Windows.Forms.Label()
        Me.EventDescTextBox = New System.Windows.Forms.TextBox()
        Me.RecipientsTextBox = New System.Windows.Forms.RichTextBox()
        Me.AlertThresholdTextBox = New System.Windows.Forms.TextBox()
        Me.OptionsGroupBox = New System.Windows.Forms.GroupBox()
        Me.RemoveButton = New System.Windows.Forms.Button()
        Me.AddSharesButton = New System.Windows.Forms.Button()
        Me.ShareListBox = New System.Windows.Forms.ListBox()
        Me.ShareNameLabel = New System.Windows.Forms.Label()
        Me.SearchButton = New System.Windows.Forms.Button()
        Me.SenderTextBox = New System.Windows.Forms.TextBox()
        Me.SmtpTextBox = New System.Windows.Forms.TextBox()
        Me.EventIdTextBox = New System.Windows.Forms.TextBox()
        Me.SendAlertLabel = New System.Windows.Forms.Label()
        Me.RecipientLabel = New System.Windows.Forms.Label()
        Me.SenderLabel = New System.Windows.Forms.Label()
        Me.SmtpServerLabel = New System.Windows.Forms.Label()
        Me.EventIdLabel = New System.Windows.Forms.Label()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.CancelButton = New System.Windows.Forms.Button()
        CType(Me.InputErrorProvider, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.OptionsGroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'EventsLabel
        '
        Me.EventsLabel.AutoSize = True
        Me.EventsLabel.Location = New System.Drawing.Point(249, 318)
        Me.EventsLabel.Name = "lblevnt"
        Me.EventsLabel.Size = New System.Drawing.Size(39, 13)
        Me.EventsLabel.TabIndex = 16
        Me.EventsLabel.Text = "events"
        '
        'InputErrorProvider
        '
        Me.InputErrorProvider.ContainerControl = Me
        '
        'SendMailCheckBox
        '
        Me.SendMailCheckBox.AutoSize = True
        Me.SendMailCheckBox.Location = New System.Drawing.Point(9, 151)
        Me.SendMailCheckBox.Name = "chkSendmail"
        Me.SendMailCheckBox.Size = New System.Drawing.Size(130, 17)
        Me.SendMailCheckBox.TabIndex = 12
        Me.SendMailCheckBox.Text = "Send E-mail (Optional)"
        Me.SendMailCheckBox.UseVisualStyleBackColor = True
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.AutoSize = True
        Me.DescriptionLabel.Location = New System.Drawing.Point(55, 338)
        Me.DescriptionLabel.Name = "lblDesc"
        Me.DescriptionLabel.Size = New System.Drawing.Size(111, 13)
        Me.DescriptionLabel.TabIndex = 7
        Me.DescriptionLabel.Text = "Description (Optional):"
        '
        'EventDescTextBox
        '
        Me.EventDescTextBox.Location = New System.Drawing.Point(184, 338)
        Me.EventDescTextBox.Name = "txtEventDesc"
        Me.EventDescTextBox.ReadOnly = True
        Me.EventDescTextBox.Size = New System.Drawing.Size(230, 20)
        Me.EventDescTextBox.TabIndex = 17
        '
        'RecipientsTextBox
        '
        Me.RecipientsTextBox.Enabled = False
        Me.RecipientsTextBox.Location = New System.Drawing.Point(184, 231)
        Me.RecipientsTextBox.Name = "rTxtRecipients"
        Me.RecipientsTextBox.Size = New System.Drawing.Size(230, 79)
        Me.RecipientsTextBox.TabIndex = 15
        Me.RecipientsTextBox.Text = ""
        '
        'AlertThresholdTextBox
        '
        Me.AlertThresholdTextBox.Location = New System.Drawing.Point(184, 315)
        Me.AlertThresholdTextBox.Name = "txtAlertThreshold"
        Me.AlertThresholdTextBox.ReadOnly = True
        Me.AlertThresholdTextBox.Size = New System.Drawing.Size(59, 20)
        Me.AlertThresholdTextBox.TabIndex = 16
        '
        'OptionsGroupBox
        '
        Me.OptionsGroupBox.Controls.Add(Me.RemoveButton)
        Me.OptionsGroupBox.Controls.Add(Me.AddSharesButton)
        Me.OptionsGroupBox.Controls.Add(Me.ShareListBox)
        Me.OptionsGroupBox.Controls.Add(Me.ShareNameLabel)
        Me.OptionsGroupBox.Controls.Add(Me.EventsLabel)
        Me.OptionsGroupBox.Controls.Add(Me.SendMailCheckBox)
        Me.OptionsGroupBox.Controls.Add(Me.SearchButton)
        Me.OptionsGroupBox.Controls.Add(Me.DescriptionLabel)
        Me.OptionsGroupBox.Controls.Add(Me.EventDescTextBox)
        Me.OptionsGroupBox.Controls.Add(Me.RecipientsTextBox)
        Me.OptionsGroupBox.Controls.Add(Me.AlertThresholdTextBox)
        Me.OptionsGroupBox.Controls.Add(Me.SenderTextBox)
        Me.OptionsGroupBox.Controls.Add(Me.SmtpTextBox)
        Me.OptionsGroupBox.Controls.Add(Me.EventIdTextBox)
        Me.OptionsGroupBox.Controls.Add(Me.SendAlertLabel)
        Me.OptionsGroupBox.Controls.Add(Me.RecipientLabel)
        Me.OptionsGroupBox.Controls.Add(Me.SenderLabel)
        Me.OptionsGroupBox.Controls.Add(Me.SmtpServerLabel)
        Me.OptionsGroupBox.Controls.Add(Me.EventIdLabel)
        Me.OptionsGroupBox.Location = New System.Drawing.Point(3, 3)
        Me.OptionsGroupBox.Name = "GroupBox1"
        Me.OptionsGroupBox.Size = New System.Drawing.Size(442, 366)
        Me.OptionsGroupBox.TabIndex = 19
        Me.OptionsGroupBox.TabStop = False
        '
        'RemoveButton
        '
        Me.RemoveButton.Image = CType(resources.GetObject("btnRemove.Image"), System.Drawing.Image)
        Me.RemoveButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.RemoveButton.Location = New System.Drawing.Point(363, 78)
        Me.RemoveButton.Name = "btnRemove"
        Me.RemoveButton.Size = New System.Drawing.Size(74, 23)
        Me.RemoveButton.TabIndex = 18
        Me.RemoveButton.Text = "&Remove"
        Me.RemoveButton.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.RemoveButton.UseVisualStyleBackColor = True
        Me.RemoveButton.Visible = False
        '
        'AddSharesButton
        '
        Me.AddSharesButton.Image = CType(resources.GetObject("btnAddShares.Image"), System.Drawing.Image)
        Me.AddSharesButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.AddSharesButton.Location = New System.Drawing.Point(362, 47)
        Me.AddSharesButton.Name = "btnAddShares"
        Me.AddSharesButton.Size = New System.Drawing.Size(75, 24)
        Me.AddSharesButton.TabIndex = 11
        Me.AddSharesButton.Text = "&Add"
        Me.AddSharesButton.UseVisualStyleBackColor = True
        '
        'ShareListBox
        '
        Me.ShareListBox.FormattingEnabled = True
        Me.ShareListBox.Location = New System.Drawing.Point(129, 47)
        Me.ShareListBox.Name = "lstShare"
        Me.ShareListBox.SelectionMode = System.Windows.Forms.SelectionMode.None
        Me.ShareListBox.Size = New System.Drawing.Size(230, 95)
        Me.ShareListBox.TabIndex = 10
        '
        'ShareNameLabel
        '
        Me.ShareNameLabel.AutoSize = True
        Me.ShareNameLabel.Location = New System.Drawing.Point(3, 49)
        Me.ShareNameLabel.Name = "lblShareName"
        Me.ShareNameLabel.Size = New System.Drawing.Size(124, 13)
        Me.ShareNameLabel.TabIndex = 2
        Me.ShareNameLabel.Text = "Share/Folder/File Name:" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'SearchButton
        '
        Me.SearchButton.Location = New System.Drawing.Point(362, 16)
        Me.SearchButton.Name = "btnSearch"
        Me.SearchButton.Size = New System.Drawing.Size(75, 24)
        Me.SearchButton.TabIndex = 9
        Me.SearchButton.Text = "&Select..."
        Me.SearchButton.UseVisualStyleBackColor = True
        '
        'SenderTextBox
        '
        Me.SenderTextBox.Location = New System.Drawing.Point(184, 205)
        Me.SenderTextBox.Name = "txtSender"
        Me.SenderTextBox.ReadOnly = True
        Me.SenderTextBox.Size = New System.Drawing.Size(230, 20)
        Me.SenderTextBox.TabIndex = 14
        '
        'SmtpTextBox
        '
        Me.SmtpTextBox.Location = New System.Drawing.Point(184, 179)
        Me.SmtpTextBox.Name = "txtSMTP"
        Me.SmtpTextBox.ReadOnly = True
        Me.SmtpTextBox.Size = New System.Drawing.Size(230, 20)
        Me.SmtpTextBox.TabIndex = 13
        '
        'EventIdTextBox
        '
        Me.EventIdTextBox.Location = New System.Drawing.Point(129, 17)
        Me.EventIdTextBox.Name = "txtEventID"
        Me.EventIdTextBox.Size = New System.Drawing.Size(230, 20)
        Me.EventIdTextBox.TabIndex = 8
        '
        'SendAlertLabel
        '
        Me.SendAlertLabel.AutoSize = True
        Me.SendAlertLabel.Location = New System.Drawing.Point(55, 315)
        Me.SendAlertLabel.Name = "lblSendAlert"
        Me.SendAlertLabel.Size = New System.Drawing.Size(108, 13)
        Me.SendAlertLabel.TabIndex = 6
        Me.SendAlertLabel.Text = "Send Alerts for every:"
        '
        'RecipientLabel
        '
        Me.RecipientLabel.AutoSize = True
        Me.RecipientLabel.Location = New System.Drawing.Point(55, 231)
        Me.RecipientLabel.Name = "lblRecipient"
        Me.RecipientLabel.Size = New System.Drawing.Size(60, 13)
        Me.RecipientLabel.TabIndex = 5
        Me.RecipientLabel.Text = "Recipients:"
        '
        'SenderLabel
        '
        Me.SenderLabel.AutoSize = True
        Me.SenderLabel.Location = New System.Drawing.Point(55, 205)
        Me.SenderLabel.Name = "lblSender"
        Me.SenderLabel.Size = New System.Drawing.Size(44, 13)
        Me.SenderLabel.TabIndex = 4
        Me.SenderLabel.Text = "Sender:"
        '
        'SmtpServerLabel
        '
        Me.SmtpServerLabel.AutoSize = True
        Me.SmtpServerLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SmtpServerLabel.Location = New System.Drawing.Point(55, 179)
        Me.SmtpServerLabel.Name = "lblSMTPServer"
        Me.SmtpServerLabel.Size = New System.Drawing.Size(105, 13)
        Me.SmtpServerLabel.TabIndex = 3
        Me.SmtpServerLabel.Text = "SMTP Server Name:"
        '
        'EventIdLabel
        '
        Me.EventIdLabel.AutoSize = True
        Me.EventIdLabel.Location = New System.Drawing.Point(6, 18)
        Me.EventIdLabel.Name = "lblEventID"
        Me.EventIdLabel.Size = New System.Drawing.Size(55, 13)
        Me.EventIdLabel.TabIndex = 1
        Me.EventIdLabel.Text = "Event ID: "
        '
        'OkButton
        '
        Me.OkButton.Location = New System.Drawing.Point(286, 375)
        Me.OkButton.Name = "btnOK"
        Me.OkButton.Size = New System.Drawing.Size(75, 23)
        Me.OkButton.TabIndex = 18
        Me.OkButton.Text = "&OK"
        Me.OkButton.UseVisualStyleBackColor = True
        '
        'CancelButton
        '
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Location = New System.Drawing.Point(366, 375)
        Me.CancelButton.Name = "btnCancel"
        Me.CancelButton.Size = New System.Drawing.Size(75, 23)
        Me.CancelButton.TabIndex = 19
        Me.CancelButton.Text = "&Cancel"
        Me.CancelButton.UseVisualStyleBackColor = True
        '
        'frmAddEventID
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(449, 403)
        Me.Controls.Add(Me.OptionsGroupBox)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.CancelButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAddEventID"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "frmAddAlerts"
        CType(Me.InputErrorProvider, System.ComponentModel.ISupportInitialize).EndInit()
        Me.OptionsGroupBox.ResumeLayout(False)
        Me.OptionsGroupBox.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents EventsLabel As System.Windows.Forms.Label
    Friend WithEvents InputErrorProvider As System.Windows.Forms.ErrorProvider
    Friend WithEvents OptionsGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents ShareNameLabel As System.Windows.Forms.Label
    Friend WithEvents SendMailCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents SearchButton As System.Windows.Forms.Button
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents EventDescTextBox As System.Windows.Forms.TextBox
    Friend WithEvents RecipientsTextBox As System.Windows.Forms.RichTextBox
    Friend WithEvents AlertThresholdTextBox As System.Windows.Forms.TextBox
    Friend WithEvents SenderTextBox As System.Windows.Forms.TextBox
    Friend WithEvents SmtpTextBox As System.Windows.Forms.TextBox
    Friend WithEvents EventIdTextBox As System.Windows.Forms.TextBox
    Friend WithEvents SendAlertLabel As System.Windows.Forms.Label
    Friend WithEvents RecipientLabel As System.Windows.Forms.Label
    Friend WithEvents SenderLabel As System.Windows.Forms.Label
    Friend WithEvents SmtpServerLabel As System.Windows.Forms.Label
    Friend WithEvents EventIdLabel As System.Windows.Forms.Label
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents AddSharesButton As System.Windows.Forms.Button
    Friend WithEvents ShareListBox As System.Windows.Forms.ListBox
    Friend WithEvents RemoveButton As System.Windows.Forms.Button

End Class
End Namespace
