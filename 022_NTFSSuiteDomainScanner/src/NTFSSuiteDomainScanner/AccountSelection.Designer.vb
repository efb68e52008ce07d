Namespace NTFSSuiteDomainScanner
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AccountSelection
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
        Me.components = New System.ComponentModel.Container
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AccountSelection))
        Me.cmdInfo = New System.Windows.Forms.Button
        Me.cmdAddAccount = New System.Windows.Forms.Button
        Me.txtSpecifyAccountName = New System.Windows.Forms.TextBox
        Me.lblAccountName = New System.Windows.Forms.Label
        Me.cmdRemoveAccntFromList = New System.Windows.Forms.Button
        Me.lvwSelectedAccounts = New System.Windows.Forms.ListView
        Me.lblSelectedAccounts = New System.Windows.Forms.Label
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblProfileName = New System.Windows.Forms.Label
        Me.txtProfileName = New System.Windows.Forms.TextBox
        Me.ToolTip2 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Label1 = New System.Windows.Forms.Label
        Me.cmdBrowse = New System.Windows.Forms.Button
        Me.lblExampleAccounts = New System.Windows.Forms.Label
        Me.grdSelectedAccounts = New System.Windows.Forms.DataGridView
        CType(Me.FormViewError, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdSelectedAccounts, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdInfo
        '
        Me.cmdInfo.BackColor = System.Drawing.Color.Transparent
        Me.cmdInfo.Image = CType(resources.GetObject("cmdInfo.Image"), System.Drawing.Image)
        Me.cmdInfo.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdInfo.Location = New System.Drawing.Point(197, 57)
        Me.cmdInfo.Name = "cmdInfo"
        Me.cmdInfo.Size = New System.Drawing.Size(27, 23)
        Me.cmdInfo.TabIndex = 4
        Me.cmdInfo.UseVisualStyleBackColor = False
        Me.cmdInfo.Visible = False
        '
        'cmdAddAccount
        '
        Me.cmdAddAccount.Image = CType(resources.GetObject("cmdAddAccount.Image"), System.Drawing.Image)
        Me.cmdAddAccount.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.cmdAddAccount.Location = New System.Drawing.Point(362, 30)
        Me.cmdAddAccount.Name = "cmdAddAccount"
        Me.cmdAddAccount.Size = New System.Drawing.Size(52, 23)
        Me.cmdAddAccount.TabIndex = 3
        Me.cmdAddAccount.Text = "A&dd"
        Me.cmdAddAccount.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdAddAccount.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ToolTip2.SetToolTip(Me.cmdAddAccount, "Add account")
        Me.cmdAddAccount.UseVisualStyleBackColor = True
        '
        'txtSpecifyAccountName
        '
        Me.txtSpecifyAccountName.Location = New System.Drawing.Point(104, 30)
        Me.txtSpecifyAccountName.Name = "txtSpecifyAccountName"
        Me.txtSpecifyAccountName.Size = New System.Drawing.Size(252, 20)
        Me.txtSpecifyAccountName.TabIndex = 2
        '
        'lblAccountName
        '
        Me.lblAccountName.AutoSize = True
        Me.lblAccountName.Location = New System.Drawing.Point(17, 33)
        Me.lblAccountName.Name = "lblAccountName"
        Me.lblAccountName.Size = New System.Drawing.Size(81, 13)
        Me.lblAccountName.TabIndex = 0
        Me.lblAccountName.Text = "Account Name:"
        '
        'cmdRemoveAccntFromList
        '
        Me.cmdRemoveAccntFromList.Location = New System.Drawing.Point(491, 132)
        Me.cmdRemoveAccntFromList.Name = "cmdRemoveAccntFromList"
        Me.cmdRemoveAccntFromList.Size = New System.Drawing.Size(66, 23)
        Me.cmdRemoveAccntFromList.TabIndex = 7
        Me.cmdRemoveAccntFromList.Text = "R&emove"
        Me.cmdRemoveAccntFromList.UseVisualStyleBackColor = True
        Me.cmdRemoveAccntFromList.Visible = False
        '
        'lvwSelectedAccounts
        '
        Me.lvwSelectedAccounts.HideSelection = False
        Me.lvwSelectedAccounts.Location = New System.Drawing.Point(23, 132)
        Me.lvwSelectedAccounts.Name = "lvwSelectedAccounts"
        Me.lvwSelectedAccounts.Size = New System.Drawing.Size(465, 187)
        Me.lvwSelectedAccounts.TabIndex = 6
        Me.lvwSelectedAccounts.UseCompatibleStateImageBehavior = False
        Me.lvwSelectedAccounts.View = System.Windows.Forms.View.Details
        Me.lvwSelectedAccounts.Visible = False
        '
        'lblSelectedAccounts
        '
        Me.lblSelectedAccounts.AutoSize = True
        Me.lblSelectedAccounts.Location = New System.Drawing.Point(17, 111)
        Me.lblSelectedAccounts.Name = "lblSelectedAccounts"
        Me.lblSelectedAccounts.Size = New System.Drawing.Size(100, 13)
        Me.lblSelectedAccounts.TabIndex = 10
        Me.lblSelectedAccounts.Text = "Selected Accounts:"
        '
        'lblProfileName
        '
        Me.lblProfileName.AutoSize = True
        Me.lblProfileName.Location = New System.Drawing.Point(17, 6)
        Me.lblProfileName.Name = "lblProfileName"
        Me.lblProfileName.Size = New System.Drawing.Size(70, 13)
        Me.lblProfileName.TabIndex = 4
        Me.lblProfileName.Text = "Profile Name:"
        '
        'txtProfileName
        '
        Me.txtProfileName.Location = New System.Drawing.Point(104, 3)
        Me.txtProfileName.Name = "txtProfileName"
        Me.txtProfileName.Size = New System.Drawing.Size(252, 20)
        Me.txtProfileName.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(20, 62)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(171, 13)
        Me.Label1.TabIndex = 13
        Me.Label1.Text = "Add Accounts from domain\server:"
        Me.Label1.Visible = False
        '
        'cmdBrowse
        '
        Me.cmdBrowse.Location = New System.Drawing.Point(420, 30)
        Me.cmdBrowse.Name = "cmdBrowse"
        Me.cmdBrowse.Size = New System.Drawing.Size(136, 23)
        Me.cmdBrowse.TabIndex = 5
        Me.cmdBrowse.Text = "B&rowse and Select..."
        Me.cmdBrowse.UseVisualStyleBackColor = True
        '
        'lblExampleAccounts
        '
        Me.lblExampleAccounts.AutoSize = True
        Me.lblExampleAccounts.Location = New System.Drawing.Point(101, 58)
        Me.lblExampleAccounts.Name = "lblExampleAccounts"
        Me.lblExampleAccounts.Size = New System.Drawing.Size(377, 52)
        Me.lblExampleAccounts.TabIndex = 14
        Me.lblExampleAccounts.Text = resources.GetString("lblExampleAccounts.Text")
        '
        'grdSelectedAccounts
        '
        Me.grdSelectedAccounts.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.grdSelectedAccounts.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.grdSelectedAccounts.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.grdSelectedAccounts.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.grdSelectedAccounts.DefaultCellStyle = DataGridViewCellStyle2
        Me.grdSelectedAccounts.GridColor = System.Drawing.SystemColors.ControlLightLight
        Me.grdSelectedAccounts.Location = New System.Drawing.Point(20, 132)
        Me.grdSelectedAccounts.Name = "grdSelectedAccounts"
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.grdSelectedAccounts.RowHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.grdSelectedAccounts.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.grdSelectedAccounts.Size = New System.Drawing.Size(536, 187)
        Me.grdSelectedAccounts.TabIndex = 15
        '
        'AccountSelection
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.grdSelectedAccounts)
        Me.Controls.Add(Me.lblExampleAccounts)
        Me.Controls.Add(Me.cmdInfo)
        Me.Controls.Add(Me.cmdBrowse)
        Me.Controls.Add(Me.cmdAddAccount)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtSpecifyAccountName)
        Me.Controls.Add(Me.lblAccountName)
        Me.Controls.Add(Me.txtProfileName)
        Me.Controls.Add(Me.lblProfileName)
        Me.Controls.Add(Me.lblSelectedAccounts)
        Me.Controls.Add(Me.lvwSelectedAccounts)
        Me.Controls.Add(Me.cmdRemoveAccntFromList)
        Me.Description = "Select the User and/or Group accounts for which you would like to create a profile" & _
            "."
        Me.DoubleBuffered = True
        Me.Name = "AccountSelection"
        Me.Size = New System.Drawing.Size(621, 356)
        Me.Title = "Select User/Group Account(s)"
        CType(Me.FormViewError, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdSelectedAccounts, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblAccountName As System.Windows.Forms.Label
    Friend WithEvents cmdAddAccount As System.Windows.Forms.Button
    Friend WithEvents txtSpecifyAccountName As System.Windows.Forms.TextBox
    Friend WithEvents cmdInfo As System.Windows.Forms.Button
    Friend WithEvents cmdRemoveAccntFromList As System.Windows.Forms.Button
    Friend WithEvents lblSelectedAccounts As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents lblProfileName As System.Windows.Forms.Label
    Friend WithEvents txtProfileName As System.Windows.Forms.TextBox
    Public WithEvents lvwSelectedAccounts As System.Windows.Forms.ListView
    Friend WithEvents ToolTip2 As System.Windows.Forms.ToolTip
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmdBrowse As System.Windows.Forms.Button
    Friend WithEvents lblExampleAccounts As System.Windows.Forms.Label
    Friend WithEvents grdSelectedAccounts As System.Windows.Forms.DataGridView
End Class
End Namespace
