<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmStatusDialogManager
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmStatusDialogManager))
        Me.lblCurrentProcessDescription = New System.Windows.Forms.Label()
        Me.lblOverallProcessDescription = New System.Windows.Forms.Label()
        Me.txtHidden = New System.Windows.Forms.TextBox()
        Me.txtOverallProcessDescription = New System.Windows.Forms.RichTextBox()
        Me.txtCurrentProcessDescription = New System.Windows.Forms.RichTextBox()
        Me.Picture1 = New System.Windows.Forms.PictureBox()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.pbrProgress = New System.Windows.Forms.ProgressBar()
        Me.txtCurrentTaskname = New System.Windows.Forms.RichTextBox()
        Me.lblCurrentTaskname = New System.Windows.Forms.Label()
        CType(Me.Picture1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblCurrentProcessDescription
        '
        Me.lblCurrentProcessDescription.Location = New System.Drawing.Point(13, 87)
        Me.lblCurrentProcessDescription.Name = "lblCurrentProcessDescription"
        Me.lblCurrentProcessDescription.Size = New System.Drawing.Size(266, 44)
        Me.lblCurrentProcessDescription.TabIndex = 2
        '
        'lblOverallProcessDescription
        '
        Me.lblOverallProcessDescription.Location = New System.Drawing.Point(13, 50)
        Me.lblOverallProcessDescription.Name = "lblOverallProcessDescription"
        Me.lblOverallProcessDescription.Size = New System.Drawing.Size(266, 37)
        Me.lblOverallProcessDescription.TabIndex = 1
        '
        'txtHidden
        '
        Me.txtHidden.Location = New System.Drawing.Point(267, 5)
        Me.txtHidden.Multiline = True
        Me.txtHidden.Name = "txtHidden"
        Me.txtHidden.Size = New System.Drawing.Size(10, 21)
        Me.txtHidden.TabIndex = 6
        Me.txtHidden.Visible = False
        '
        'txtOverallProcessDescription
        '
        Me.txtOverallProcessDescription.Location = New System.Drawing.Point(46, 12)
        Me.txtOverallProcessDescription.Name = "txtOverallProcessDescription"
        Me.txtOverallProcessDescription.Size = New System.Drawing.Size(207, 31)
        Me.txtOverallProcessDescription.TabIndex = 7
        Me.txtOverallProcessDescription.Text = ""
        '
        'txtCurrentProcessDescription
        '
        Me.txtCurrentProcessDescription.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCurrentProcessDescription.Location = New System.Drawing.Point(267, 8)
        Me.txtCurrentProcessDescription.Name = "txtCurrentProcessDescription"
        Me.txtCurrentProcessDescription.Size = New System.Drawing.Size(10, 23)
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
        Me.Picture1.Location = New System.Drawing.Point(-3, -1)
        Me.Picture1.Name = "Picture1"
        Me.Picture1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Picture1.Size = New System.Drawing.Size(47, 44)
        Me.Picture1.TabIndex = 9
        Me.Picture1.TabStop = False
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(101, 106)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(69, 25)
        Me.cmdCancel.TabIndex = 0
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseMnemonic = False
        Me.cmdCancel.UseVisualStyleBackColor = True
        Me.cmdCancel.Visible = False
        '
        'pbrProgress
        '
        Me.pbrProgress.Location = New System.Drawing.Point(12, 64)
        Me.pbrProgress.Name = "pbrProgress"
        Me.pbrProgress.Size = New System.Drawing.Size(244, 20)
        Me.pbrProgress.TabIndex = 6
        Me.pbrProgress.Visible = False
        '
        'txtCurrentTaskname
        '
        Me.txtCurrentTaskname.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCurrentTaskname.Location = New System.Drawing.Point(267, 37)
        Me.txtCurrentTaskname.Name = "txtCurrentTaskname"
        Me.txtCurrentTaskname.Size = New System.Drawing.Size(10, 23)
        Me.txtCurrentTaskname.TabIndex = 10
        Me.txtCurrentTaskname.Text = ""
        '
        'lblCurrentTaskname
        '
        Me.lblCurrentTaskname.Location = New System.Drawing.Point(56, 5)
        Me.lblCurrentTaskname.Name = "lblCurrentTaskname"
        Me.lblCurrentTaskname.Size = New System.Drawing.Size(214, 40)
        Me.lblCurrentTaskname.TabIndex = 11
        '
        'frmStatusDialogManager
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(295, 133)
        Me.ControlBox = False
        Me.Controls.Add(Me.Picture1)
        Me.Controls.Add(Me.txtCurrentProcessDescription)
        Me.Controls.Add(Me.txtCurrentTaskname)
        Me.Controls.Add(Me.txtOverallProcessDescription)
        Me.Controls.Add(Me.txtHidden)
        Me.Controls.Add(Me.pbrProgress)
        Me.Controls.Add(Me.lblOverallProcessDescription)
        Me.Controls.Add(Me.lblCurrentTaskname)
        Me.Controls.Add(Me.lblCurrentProcessDescription)
        Me.Controls.Add(Me.cmdCancel)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmStatusDialogManager"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        CType(Me.Picture1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblCurrentProcessDescription As System.Windows.Forms.Label
    Friend WithEvents lblOverallProcessDescription As System.Windows.Forms.Label
    Friend WithEvents txtHidden As System.Windows.Forms.TextBox
    Friend WithEvents txtOverallProcessDescription As System.Windows.Forms.RichTextBox
    Public WithEvents txtCurrentProcessDescription As System.Windows.Forms.RichTextBox
    Public WithEvents Picture1 As System.Windows.Forms.PictureBox
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents pbrProgress As System.Windows.Forms.ProgressBar
    Public WithEvents txtCurrentTaskname As System.Windows.Forms.RichTextBox
    Friend WithEvents lblCurrentTaskname As System.Windows.Forms.Label
End Class
