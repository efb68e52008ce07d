Namespace ComputerBrowser
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BrowseComputersForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents tvwHiddenSource As System.Windows.Forms.TreeView
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents tvwEnterprise As System.Windows.Forms.TreeView
    Public WithEvents img16by16 As System.Windows.Forms.ImageList
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BrowseComputersForm))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.tvwHiddenSource = New System.Windows.Forms.TreeView
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.tvwEnterprise = New System.Windows.Forms.TreeView
        Me.img16by16 = New System.Windows.Forms.ImageList(Me.components)
        Me.cmdNewDirectoryContext = New System.Windows.Forms.Button
        Me.chkADServers = New System.Windows.Forms.CheckBox
        Me.chkADDomainControllers = New System.Windows.Forms.CheckBox
        Me.btnAddDomains = New System.Windows.Forms.Button
        Me.btnAD = New System.Windows.Forms.Button
        Me.btnBrowse = New System.Windows.Forms.Button
        Me.optAD = New System.Windows.Forms.RadioButton
        Me.optNetBrowser = New System.Windows.Forms.RadioButton
        Me.chkADWorkstations = New System.Windows.Forms.CheckBox
        Me.ImgChecklist = New System.Windows.Forms.ImageList(Me.components)
        Me.tbrTools = New System.Windows.Forms.ToolStrip
        Me.cmdRefresh = New System.Windows.Forms.ToolStripButton
        Me.tbrTools.SuspendLayout()
        Me.SuspendLayout()
        '
        'tvwHiddenSource
        '
        Me.tvwHiddenSource.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tvwHiddenSource.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvwHiddenSource.LabelEdit = True
        Me.tvwHiddenSource.Location = New System.Drawing.Point(182, 102)
        Me.tvwHiddenSource.Name = "tvwHiddenSource"
        Me.tvwHiddenSource.Size = New System.Drawing.Size(97, 49)
        Me.tvwHiddenSource.TabIndex = 3
        Me.tvwHiddenSource.Visible = False
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(205, 322)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(74, 23)
        Me.cmdOK.TabIndex = 1
        Me.cmdOK.Text = "&OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(283, 322)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(74, 23)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'tvwEnterprise
        '
        Me.tvwEnterprise.CheckBoxes = True
        Me.tvwEnterprise.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvwEnterprise.HideSelection = False
        Me.tvwEnterprise.Indent = 20
        Me.tvwEnterprise.Location = New System.Drawing.Point(3, 102)
        Me.tvwEnterprise.Name = "tvwEnterprise"
        Me.tvwEnterprise.Size = New System.Drawing.Size(359, 214)
        Me.tvwEnterprise.TabIndex = 0
        '
        'img16by16
        '
        Me.img16by16.ImageStream = CType(resources.GetObject("img16by16.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.img16by16.TransparentColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.img16by16.Images.SetKeyName(0, "computers")
        Me.img16by16.Images.SetKeyName(1, "ipsecurity")
        Me.img16by16.Images.SetKeyName(2, "net")
        Me.img16by16.Images.SetKeyName(3, "computer")
        Me.img16by16.Images.SetKeyName(4, "torch")
        Me.img16by16.Images.SetKeyName(5, "computererror")
        Me.img16by16.Images.SetKeyName(6, "domainerror")
        Me.img16by16.Images.SetKeyName(7, "unchecked_old")
        Me.img16by16.Images.SetKeyName(8, "checked_old")
        Me.img16by16.Images.SetKeyName(9, "checked")
        Me.img16by16.Images.SetKeyName(10, "unchecked")
        Me.img16by16.Images.SetKeyName(11, "greencomputersel")
        Me.img16by16.Images.SetKeyName(12, "greencomputer")
        Me.img16by16.Images.SetKeyName(13, "dots")
        Me.img16by16.Images.SetKeyName(14, "dotsexp")
        '
        'cmdNewDirectoryContext
        '
        Me.cmdNewDirectoryContext.Image = CType(resources.GetObject("cmdNewDirectoryContext.Image"), System.Drawing.Image)
        Me.cmdNewDirectoryContext.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.cmdNewDirectoryContext.Location = New System.Drawing.Point(3, 322)
        Me.cmdNewDirectoryContext.Name = "cmdNewDirectoryContext"
        Me.cmdNewDirectoryContext.Size = New System.Drawing.Size(99, 23)
        Me.cmdNewDirectoryContext.TabIndex = 4
        Me.cmdNewDirectoryContext.Text = "Add Domains"
        Me.cmdNewDirectoryContext.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdNewDirectoryContext.UseVisualStyleBackColor = True
        Me.cmdNewDirectoryContext.Visible = False
        '
        'chkADServers
        '
        Me.chkADServers.AutoSize = True
        Me.chkADServers.Checked = True
        Me.chkADServers.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkADServers.Location = New System.Drawing.Point(133, 57)
        Me.chkADServers.Name = "chkADServers"
        Me.chkADServers.Size = New System.Drawing.Size(65, 18)
        Me.chkADServers.TabIndex = 50
        Me.chkADServers.Text = "&Servers"
        Me.chkADServers.UseVisualStyleBackColor = True
        '
        'chkADDomainControllers
        '
        Me.chkADDomainControllers.AutoSize = True
        Me.chkADDomainControllers.Location = New System.Drawing.Point(19, 57)
        Me.chkADDomainControllers.Name = "chkADDomainControllers"
        Me.chkADDomainControllers.Size = New System.Drawing.Size(116, 18)
        Me.chkADDomainControllers.TabIndex = 49
        Me.chkADDomainControllers.Text = "&Domain Controllers"
        Me.chkADDomainControllers.UseVisualStyleBackColor = True
        '
        'btnAddDomains
        '
        Me.btnAddDomains.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAddDomains.Location = New System.Drawing.Point(225, 27)
        Me.btnAddDomains.Name = "btnAddDomains"
        Me.btnAddDomains.Size = New System.Drawing.Size(81, 23)
        Me.btnAddDomains.TabIndex = 48
        Me.btnAddDomains.Text = "A&dd Domains"
        Me.btnAddDomains.UseVisualStyleBackColor = True
        '
        'btnAD
        '
        Me.btnAD.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAD.ForeColor = System.Drawing.SystemColors.Control
        Me.btnAD.Image = CType(resources.GetObject("btnAD.Image"), System.Drawing.Image)
        Me.btnAD.Location = New System.Drawing.Point(189, 24)
        Me.btnAD.Name = "btnAD"
        Me.btnAD.Size = New System.Drawing.Size(29, 29)
        Me.btnAD.TabIndex = 47
        Me.btnAD.UseVisualStyleBackColor = True
        '
        'btnBrowse
        '
        Me.btnBrowse.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnBrowse.ForeColor = System.Drawing.SystemColors.Control
        Me.btnBrowse.Image = CType(resources.GetObject("btnBrowse.Image"), System.Drawing.Image)
        Me.btnBrowse.Location = New System.Drawing.Point(189, -3)
        Me.btnBrowse.Name = "btnBrowse"
        Me.btnBrowse.Size = New System.Drawing.Size(29, 29)
        Me.btnBrowse.TabIndex = 46
        Me.btnBrowse.UseVisualStyleBackColor = True
        '
        'optAD
        '
        Me.optAD.AutoSize = True
        Me.optAD.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optAD.Location = New System.Drawing.Point(9, 31)
        Me.optAD.Name = "optAD"
        Me.optAD.Size = New System.Drawing.Size(166, 17)
        Me.optAD.TabIndex = 45
        Me.optAD.Text = "Use &Active Directory Services"
        Me.optAD.UseVisualStyleBackColor = True
        '
        'optNetBrowser
        '
        Me.optNetBrowser.AutoSize = True
        Me.optNetBrowser.Checked = True
        Me.optNetBrowser.Location = New System.Drawing.Point(9, 4)
        Me.optNetBrowser.Name = "optNetBrowser"
        Me.optNetBrowser.Size = New System.Drawing.Size(179, 18)
        Me.optNetBrowser.TabIndex = 44
        Me.optNetBrowser.TabStop = True
        Me.optNetBrowser.Text = "Use Computer &Browser Service"
        Me.optNetBrowser.UseVisualStyleBackColor = True
        '
        'chkADWorkstations
        '
        Me.chkADWorkstations.AutoSize = True
        Me.chkADWorkstations.Location = New System.Drawing.Point(205, 57)
        Me.chkADWorkstations.Name = "chkADWorkstations"
        Me.chkADWorkstations.Size = New System.Drawing.Size(89, 18)
        Me.chkADWorkstations.TabIndex = 51
        Me.chkADWorkstations.Text = "&Workstations"
        Me.chkADWorkstations.UseVisualStyleBackColor = True
        '
        'ImgChecklist
        '
        Me.ImgChecklist.ImageStream = CType(resources.GetObject("ImgChecklist.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImgChecklist.TransparentColor = System.Drawing.Color.Transparent
        Me.ImgChecklist.Images.SetKeyName(0, "Refresh")
        '
        'tbrTools
        '
        Me.tbrTools.BackColor = System.Drawing.SystemColors.Control
        Me.tbrTools.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.tbrTools.CanOverflow = False
        Me.tbrTools.Dock = System.Windows.Forms.DockStyle.None
        Me.tbrTools.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tbrTools.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmdRefresh})
        Me.tbrTools.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Flow
        Me.tbrTools.Location = New System.Drawing.Point(3, 78)
        Me.tbrTools.Name = "tbrTools"
        Me.tbrTools.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.tbrTools.Size = New System.Drawing.Size(51, 22)
        Me.tbrTools.TabIndex = 168
        '
        'cmdRefresh
        '
        Me.cmdRefresh.ForeColor = System.Drawing.Color.OrangeRed
        Me.cmdRefresh.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdRefresh.Name = "cmdRefresh"
        Me.cmdRefresh.Size = New System.Drawing.Size(50, 19)
        Me.cmdRefresh.Tag = "Refresh"
        Me.cmdRefresh.Text = "&Refresh"
        '
        'BrowseComputersForm
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(365, 351)
        Me.Controls.Add(Me.tbrTools)
        Me.Controls.Add(Me.chkADWorkstations)
        Me.Controls.Add(Me.chkADServers)
        Me.Controls.Add(Me.chkADDomainControllers)
        Me.Controls.Add(Me.btnAddDomains)
        Me.Controls.Add(Me.btnAD)
        Me.Controls.Add(Me.btnBrowse)
        Me.Controls.Add(Me.optAD)
        Me.Controls.Add(Me.optNetBrowser)
        Me.Controls.Add(Me.cmdNewDirectoryContext)
        Me.Controls.Add(Me.tvwHiddenSource)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.tvwEnterprise)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmBrowseComputers"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Browse Computers"
        Me.tbrTools.ResumeLayout(False)
        Me.tbrTools.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdNewDirectoryContext As System.Windows.Forms.Button
    Friend WithEvents chkADServers As System.Windows.Forms.CheckBox
    Friend WithEvents chkADDomainControllers As System.Windows.Forms.CheckBox
    Friend WithEvents btnAddDomains As System.Windows.Forms.Button
    Friend WithEvents btnAD As System.Windows.Forms.Button
    Friend WithEvents btnBrowse As System.Windows.Forms.Button
    Friend WithEvents optAD As System.Windows.Forms.RadioButton
    Friend WithEvents optNetBrowser As System.Windows.Forms.RadioButton
    Friend WithEvents chkADWorkstations As System.Windows.Forms.CheckBox
    Friend WithEvents ImgChecklist As System.Windows.Forms.ImageList
    Public WithEvents tbrTools As System.Windows.Forms.ToolStrip
    Friend WithEvents cmdRefresh As System.Windows.Forms.ToolStripButton

End Class
End Namespace
