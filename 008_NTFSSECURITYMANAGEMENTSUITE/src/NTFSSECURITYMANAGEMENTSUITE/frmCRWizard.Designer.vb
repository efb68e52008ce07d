Namespace NTFSSECURITYMANAGEMENTSUITE
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmCRWizard
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.BackPanel = New System.Windows.Forms.Panel()
        Me.btnSwap = New System.Windows.Forms.Button()
        Me.frmforhighlight = New System.Windows.Forms.GroupBox()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.AddOneButton = New System.Windows.Forms.Button()
        Me.AddZeroButton = New System.Windows.Forms.Button()
        Me.CompareTextBox = New System.Windows.Forms.TextBox()
        Me.BaseTextBox = New System.Windows.Forms.TextBox()
        Me.lblCompareReport = New System.Windows.Forms.Label()
        Me.lblBaseReport = New System.Windows.Forms.Label()
        Me.BackPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'BackPanel
        '
        Me.BackPanel.Controls.Add(Me.btnSwap)
        Me.BackPanel.Controls.Add(Me.frmforhighlight)
        Me.BackPanel.Controls.Add(Me.btnClose)
        Me.BackPanel.Controls.Add(Me.btnOk)
        Me.BackPanel.Controls.Add(Me.AddOneButton)
        Me.BackPanel.Controls.Add(Me.AddZeroButton)
        Me.BackPanel.Controls.Add(Me.CompareTextBox)
        Me.BackPanel.Controls.Add(Me.BaseTextBox)
        Me.BackPanel.Controls.Add(Me.lblCompareReport)
        Me.BackPanel.Controls.Add(Me.lblBaseReport)
        Me.BackPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BackPanel.Location = New System.Drawing.Point(0, 0)
        Me.BackPanel.Name = "fraBack"
        Me.BackPanel.Size = New System.Drawing.Size(509, 127)
        Me.BackPanel.TabIndex = 1
        '
        'btnSwap
        '
        Me.btnSwap.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSwap.Location = New System.Drawing.Point(8, 100)
        Me.btnSwap.Name = "btnSwap"
        Me.btnSwap.Size = New System.Drawing.Size(75, 23)
        Me.btnSwap.TabIndex = 9
        Me.btnSwap.Text = "&Swap"
        Me.btnSwap.UseVisualStyleBackColor = True
        '
        'frmforhighlight
        '
        Me.frmforhighlight.BackColor = System.Drawing.SystemColors.Control
        Me.frmforhighlight.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.frmforhighlight.Location = New System.Drawing.Point(8, 84)
        Me.frmforhighlight.Name = "frmforhighlight"
        Me.frmforhighlight.Size = New System.Drawing.Size(496, 10)
        Me.frmforhighlight.TabIndex = 8
        Me.frmforhighlight.TabStop = False
        '
        'btnClose
        '
        Me.btnClose.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClose.Location = New System.Drawing.Point(429, 100)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(75, 23)
        Me.btnClose.TabIndex = 7
        Me.btnClose.Text = "&Cancel"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'btnOk
        '
        Me.btnOk.BackColor = System.Drawing.SystemColors.Control
        Me.btnOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnOk.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnOk.Location = New System.Drawing.Point(348, 100)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(75, 23)
        Me.btnOk.TabIndex = 6
        Me.btnOk.Text = "&OK"
        Me.btnOk.UseVisualStyleBackColor = False
        '
        'AddOneButton
        '
        Me.AddOneButton.BackColor = System.Drawing.SystemColors.Control
        Me.AddOneButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.AddOneButton.Location = New System.Drawing.Point(480, 52)
        Me.AddOneButton.Name = "btnAdd1"
        Me.AddOneButton.Size = New System.Drawing.Size(24, 23)
        Me.AddOneButton.TabIndex = 5
        Me.AddOneButton.UseVisualStyleBackColor = False
        '
        'AddZeroButton
        '
        Me.AddZeroButton.BackColor = System.Drawing.SystemColors.Control
        Me.AddZeroButton.Location = New System.Drawing.Point(480, 15)
        Me.AddZeroButton.Name = "btnAdd0"
        Me.AddZeroButton.Size = New System.Drawing.Size(24, 23)
        Me.AddZeroButton.TabIndex = 4
        Me.AddZeroButton.UseVisualStyleBackColor = False
        '
        'CompareTextBox
        '
        Me.CompareTextBox.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CompareTextBox.Location = New System.Drawing.Point(98, 54)
        Me.CompareTextBox.Name = "txtCompare"
        Me.CompareTextBox.Size = New System.Drawing.Size(378, 21)
        Me.CompareTextBox.TabIndex = 3
        '
        'BaseTextBox
        '
        Me.BaseTextBox.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BaseTextBox.Location = New System.Drawing.Point(98, 17)
        Me.BaseTextBox.Name = "txtBase"
        Me.BaseTextBox.Size = New System.Drawing.Size(378, 21)
        Me.BaseTextBox.TabIndex = 2
        '
        'lblCompareReport
        '
        Me.lblCompareReport.AutoSize = True
        Me.lblCompareReport.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCompareReport.Location = New System.Drawing.Point(5, 57)
        Me.lblCompareReport.Name = "lblCompareReport"
        Me.lblCompareReport.Size = New System.Drawing.Size(90, 13)
        Me.lblCompareReport.TabIndex = 1
        Me.lblCompareReport.Text = "&Compare Report:"
        '
        'lblBaseReport
        '
        Me.lblBaseReport.AutoSize = True
        Me.lblBaseReport.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBaseReport.Location = New System.Drawing.Point(5, 17)
        Me.lblBaseReport.Name = "lblBaseReport"
        Me.lblBaseReport.Size = New System.Drawing.Size(70, 13)
        Me.lblBaseReport.TabIndex = 0
        Me.lblBaseReport.Text = "&Base Report:"
        '
        'frmCRWizard
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(509, 127)
        Me.Controls.Add(Me.BackPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCRWizard"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Compare Reports"
        Me.BackPanel.ResumeLayout(False)
        Me.BackPanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents BackPanel As System.Windows.Forms.Panel
    Public WithEvents btnSwap As System.Windows.Forms.Button
    Public WithEvents frmforhighlight As System.Windows.Forms.GroupBox
    Public WithEvents btnClose As System.Windows.Forms.Button
    Public WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents AddOneButton As System.Windows.Forms.Button
    Friend WithEvents AddZeroButton As System.Windows.Forms.Button
    Friend WithEvents CompareTextBox As System.Windows.Forms.TextBox
    Friend WithEvents BaseTextBox As System.Windows.Forms.TextBox
    Public WithEvents lblCompareReport As System.Windows.Forms.Label
    Public WithEvents lblBaseReport As System.Windows.Forms.Label
End Class
End Namespace
