Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Class frmBRWizard
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmBRWizard))
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Me.HeaderPicture = New System.Windows.Forms.PictureBox
        Me.HeaderLabel = New System.Windows.Forms.Label
        Me.lblDescription = New System.Windows.Forms.Label
        Me.FooterPicture = New System.Windows.Forms.PictureBox
        Me.MainLayoutPanel = New System.Windows.Forms.TableLayoutPanel
        Me.ButtonLayoutPanel = New System.Windows.Forms.TableLayoutPanel
        Me.cmdClose = New System.Windows.Forms.Button
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.fraServer = New System.Windows.Forms.Panel
        Me.DetailPanel = New System.Windows.Forms.Panel
        Me.ReportGrid = New System.Windows.Forms.DataGridView
        Me.BottomPanel = New System.Windows.Forms.Panel
        Me.ServerSelectButton = New System.Windows.Forms.Button
        Me.ProfileComboBox = New System.Windows.Forms.ComboBox
        Me.optDomServers2 = New System.Windows.Forms.RadioButton
        Me.optDomServers1 = New System.Windows.Forms.RadioButton
        Me.tvwDomServers = New System.Windows.Forms.TreeView
        Me.ApplyButton = New System.Windows.Forms.Button
        Me.optDomServers0 = New System.Windows.Forms.RadioButton
        Me.SecondActionButton = New System.Windows.Forms.Button
        Me.ActionButton = New System.Windows.Forms.Button
        Me.fraCriteria = New System.Windows.Forms.Panel
        Me.frCriteria1 = New System.Windows.Forms.GroupBox
        Me.tvwCriteria1 = New System.Windows.Forms.TreeView
        Me.frCriteria2 = New System.Windows.Forms.GroupBox
        Me.optInput2 = New System.Windows.Forms.RadioButton
        Me.optInput1 = New System.Windows.Forms.RadioButton
        Me.txtInput = New System.Windows.Forms.TextBox
        Me.cboInput = New System.Windows.Forms.ComboBox
        Me.optInput0 = New System.Windows.Forms.RadioButton
        Me.tvwCriteria2 = New System.Windows.Forms.TreeView
        Me.lblInput = New System.Windows.Forms.Label
        Me.fraGroupsList = New System.Windows.Forms.Panel
        Me.cmdRemove = New System.Windows.Forms.Button
        Me.Frame_2 = New System.Windows.Forms.GroupBox
        Me.Frame2 = New System.Windows.Forms.Panel
        Me.txtDomName = New System.Windows.Forms.TextBox
        Me.optDom0 = New System.Windows.Forms.RadioButton
        Me.optDom1 = New System.Windows.Forms.RadioButton
        Me.lblName = New System.Windows.Forms.Label
        Me.Frame3 = New System.Windows.Forms.GroupBox
        Me.txtAcctName = New System.Windows.Forms.TextBox
        Me.optAcctType2 = New System.Windows.Forms.RadioButton
        Me.optAcctType1 = New System.Windows.Forms.RadioButton
        Me.optAcctType0 = New System.Windows.Forms.RadioButton
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.cmdAdd = New System.Windows.Forms.Button
        Me.tvwAccounts = New System.Windows.Forms.TreeView
        Me.lblInfo = New System.Windows.Forms.Label
        Me.fraReportSelection = New System.Windows.Forms.Panel
        Me.tvwBuiltinReports = New System.Windows.Forms.TreeView
        Me.HintToolTip = New System.Windows.Forms.ToolTip(Me._components)
        Me.StatusToolTip = New System.Windows.Forms.ToolTip(Me._components)
        CType(Me.HeaderPicture, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FooterPicture, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraServer.SuspendLayout()
        Me.DetailPanel.SuspendLayout()
        CType(Me.ReportGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.BottomPanel.SuspendLayout()
        Me.fraCriteria.SuspendLayout()
        Me.frCriteria1.SuspendLayout()
        Me.frCriteria2.SuspendLayout()
        Me.fraGroupsList.SuspendLayout()
        Me.Frame_2.SuspendLayout()
        Me.Frame3.SuspendLayout()
        Me.fraReportSelection.SuspendLayout()
        Me.SuspendLayout()
        '
        'HeaderPicture
        '
        Me.HeaderPicture.BackColor = System.Drawing.Color.White
        Me.HeaderPicture.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderPicture.Location = New System.Drawing.Point(0, 0)
        Me.HeaderPicture.Name = "PictureBox1"
        Me.HeaderPicture.Size = New System.Drawing.Size(623, 70)
        Me.HeaderPicture.TabIndex = 0
        Me.HeaderPicture.TabStop = False
        '
        'HeaderLabel
        '
        Me.HeaderLabel.BackColor = System.Drawing.Color.White
        Me.HeaderLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HeaderLabel.Location = New System.Drawing.Point(85, 0)
        Me.HeaderLabel.Name = "lblBanner"
        Me.HeaderLabel.Size = New System.Drawing.Size(410, 23)
        Me.HeaderLabel.TabIndex = 1
        Me.HeaderLabel.Text = "Label1"
        Me.HeaderLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblDescription
        '
        Me.lblDescription.BackColor = System.Drawing.Color.White
        Me.lblDescription.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDescription.Location = New System.Drawing.Point(11, 23)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(539, 47)
        Me.lblDescription.TabIndex = 2
        Me.lblDescription.Text = "Label2"
        '
        'FooterPicture
        '
        Me.FooterPicture.BackColor = System.Drawing.Color.White
        Me.FooterPicture.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.FooterPicture.Location = New System.Drawing.Point(550, 22)
        Me.FooterPicture.Name = "PictureBox2"
        Me.FooterPicture.Size = New System.Drawing.Size(41, 37)
        Me.FooterPicture.TabIndex = 3
        Me.FooterPicture.TabStop = False
        '
        'MainLayoutPanel
        '
        Me.MainLayoutPanel.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.OutsetPartial
        Me.MainLayoutPanel.ColumnCount = 1
        Me.MainLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.MainLayoutPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.MainLayoutPanel.Location = New System.Drawing.Point(0, 70)
        Me.MainLayoutPanel.Name = "Sep1"
        Me.MainLayoutPanel.RowCount = 1
        Me.MainLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.MainLayoutPanel.Size = New System.Drawing.Size(623, 3)
        Me.MainLayoutPanel.TabIndex = 11
        '
        'ButtonLayoutPanel
        '
        Me.ButtonLayoutPanel.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.OutsetPartial
        Me.ButtonLayoutPanel.ColumnCount = 1
        Me.ButtonLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ButtonLayoutPanel.Location = New System.Drawing.Point(0, 336)
        Me.ButtonLayoutPanel.Name = "Sep2"
        Me.ButtonLayoutPanel.RowCount = 1
        Me.ButtonLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ButtonLayoutPanel.Size = New System.Drawing.Size(617, 3)
        Me.ButtonLayoutPanel.TabIndex = 12
        '
        'cmdClose
        '
        Me.cmdClose.BackColor = System.Drawing.SystemColors.Control
        Me.cmdClose.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdClose.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdClose.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdClose.Location = New System.Drawing.Point(546, 404)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdClose.Size = New System.Drawing.Size(73, 25)
        Me.cmdClose.TabIndex = 15
        Me.cmdClose.Text = "C&lose"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(388, 404)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(73, 25)
        Me.cmdOK.TabIndex = 14
        Me.cmdOK.Text = "&OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(467, 404)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(73, 25)
        Me.cmdCancel.TabIndex = 13
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'fraServer
        '
        Me.fraServer.BackColor = System.Drawing.SystemColors.Control
        Me.fraServer.Controls.Add(Me.DetailPanel)
        Me.fraServer.Controls.Add(Me.BottomPanel)
        Me.fraServer.Controls.Add(Me.SecondActionButton)
        Me.fraServer.Controls.Add(Me.ActionButton)
        Me.fraServer.Cursor = System.Windows.Forms.Cursors.Default
        Me.fraServer.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraServer.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraServer.Location = New System.Drawing.Point(0, 73)
        Me.fraServer.Name = "fraServer"
        Me.fraServer.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraServer.Size = New System.Drawing.Size(623, 325)
        Me.fraServer.TabIndex = 16
        Me.fraServer.Text = "Domains/Servers: "
        '
        'DetailPanel
        '
        Me.DetailPanel.Controls.Add(Me.ReportGrid)
        Me.DetailPanel.Location = New System.Drawing.Point(0, 0)
        Me.DetailPanel.Name = "pnlConfigureServers"
        Me.DetailPanel.Size = New System.Drawing.Size(623, 325)
        Me.DetailPanel.TabIndex = 23
        '
        'ReportGrid
        '
        Me.ReportGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.ReportGrid.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        Me.ReportGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.ReportGrid.DefaultCellStyle = DataGridViewCellStyle2
        Me.ReportGrid.GridColor = System.Drawing.SystemColors.ControlLightLight
        Me.ReportGrid.Location = New System.Drawing.Point(3, 0)
        Me.ReportGrid.Name = "grdServers"
        Me.ReportGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.ReportGrid.Size = New System.Drawing.Size(620, 325)
        Me.ReportGrid.TabIndex = 0
        '
        'BottomPanel
        '
        Me.BottomPanel.Controls.Add(Me.ServerSelectButton)
        Me.BottomPanel.Controls.Add(Me.ProfileComboBox)
        Me.BottomPanel.Controls.Add(Me.optDomServers2)
        Me.BottomPanel.Controls.Add(Me.optDomServers1)
        Me.BottomPanel.Controls.Add(Me.tvwDomServers)
        Me.BottomPanel.Controls.Add(Me.ApplyButton)
        Me.BottomPanel.Controls.Add(Me.optDomServers0)
        Me.BottomPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BottomPanel.Location = New System.Drawing.Point(0, 0)
        Me.BottomPanel.Name = "pnlFileServers"
        Me.BottomPanel.Size = New System.Drawing.Size(623, 325)
        Me.BottomPanel.TabIndex = 108
        Me.BottomPanel.Visible = False
        '
        'ServerSelectButton
        '
        Me.ServerSelectButton.Image = CType(resources.GetObject("tsAdDomain.Image"), System.Drawing.Image)
        Me.ServerSelectButton.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.ServerSelectButton.Location = New System.Drawing.Point(155, 35)
        Me.ServerSelectButton.Name = "tsAdDomain"
        Me.ServerSelectButton.Size = New System.Drawing.Size(102, 23)
        Me.ServerSelectButton.TabIndex = 111
        Me.ServerSelectButton.Text = "Add Domains"
        Me.ServerSelectButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ServerSelectButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ServerSelectButton.UseVisualStyleBackColor = True
        Me.ServerSelectButton.Visible = False
        '
        'ProfileComboBox
        '
        Me.ProfileComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ProfileComboBox.FormattingEnabled = True
        Me.ProfileComboBox.Location = New System.Drawing.Point(122, 284)
        Me.ProfileComboBox.Name = "cboProfilelist"
        Me.ProfileComboBox.Size = New System.Drawing.Size(137, 22)
        Me.ProfileComboBox.TabIndex = 110
        '
        'optDomServers2
        '
        Me.optDomServers2.AutoSize = True
        Me.optDomServers2.BackColor = System.Drawing.SystemColors.Control
        Me.optDomServers2.Cursor = System.Windows.Forms.Cursors.Default
        Me.optDomServers2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optDomServers2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optDomServers2.Location = New System.Drawing.Point(6, 286)
        Me.optDomServers2.Name = "optDomServers2"
        Me.optDomServers2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optDomServers2.Size = New System.Drawing.Size(120, 17)
        Me.optDomServers2.TabIndex = 108
        Me.optDomServers2.TabStop = True
        Me.optDomServers2.Text = "Select Scan Profile: "
        Me.optDomServers2.UseVisualStyleBackColor = False
        '
        'optDomServers1
        '
        Me.optDomServers1.AutoSize = True
        Me.optDomServers1.BackColor = System.Drawing.SystemColors.Control
        Me.optDomServers1.Cursor = System.Windows.Forms.Cursors.Default
        Me.optDomServers1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optDomServers1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optDomServers1.Location = New System.Drawing.Point(6, 3)
        Me.optDomServers1.Name = "optDomServers1"
        Me.optDomServers1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optDomServers1.Size = New System.Drawing.Size(94, 17)
        Me.optDomServers1.TabIndex = 107
        Me.optDomServers1.TabStop = True
        Me.optDomServers1.Text = "Select Servers"
        Me.optDomServers1.UseVisualStyleBackColor = False
        '
        'tvwDomServers
        '
        Me.tvwDomServers.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvwDomServers.Indent = 20
        Me.tvwDomServers.ItemHeight = 20
        Me.tvwDomServers.Location = New System.Drawing.Point(20, 21)
        Me.tvwDomServers.Name = "tvwDomServers"
        Me.tvwDomServers.Size = New System.Drawing.Size(279, 257)
        Me.tvwDomServers.TabIndex = 109
        '
        'ApplyButton
        '
        Me.ApplyButton.BackColor = System.Drawing.Color.Transparent
        Me.ApplyButton.Image = CType(resources.GetObject("cmdInfo.Image"), System.Drawing.Image)
        Me.ApplyButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ApplyButton.Location = New System.Drawing.Point(265, 283)
        Me.ApplyButton.Name = "cmdInfo"
        Me.ApplyButton.Size = New System.Drawing.Size(27, 23)
        Me.ApplyButton.TabIndex = 106
        Me.ApplyButton.UseVisualStyleBackColor = False
        '
        'optDomServers0
        '
        Me.optDomServers0.BackColor = System.Drawing.SystemColors.Control
        Me.optDomServers0.Cursor = System.Windows.Forms.Cursors.Default
        Me.optDomServers0.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optDomServers0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optDomServers0.Location = New System.Drawing.Point(6, 0)
        Me.optDomServers0.Name = "optDomServers0"
        Me.optDomServers0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optDomServers0.Size = New System.Drawing.Size(105, 21)
        Me.optDomServers0.TabIndex = 20
        Me.optDomServers0.TabStop = True
        Me.optDomServers0.Text = "&All Domains"
        Me.optDomServers0.UseVisualStyleBackColor = False
        '
        'SecondActionButton
        '
        Me.SecondActionButton.Image = CType(resources.GetObject("newprofile.Image"), System.Drawing.Image)
        Me.SecondActionButton.Location = New System.Drawing.Point(419, 149)
        Me.SecondActionButton.Name = "newprofile"
        Me.SecondActionButton.Size = New System.Drawing.Size(30, 22)
        Me.SecondActionButton.TabIndex = 24
        Me.HintToolTip.SetToolTip(Me.SecondActionButton, "New Profile")
        Me.SecondActionButton.UseVisualStyleBackColor = True
        Me.SecondActionButton.Visible = False
        '
        'ActionButton
        '
        Me.ActionButton.Image = CType(resources.GetObject("editprofile.Image"), System.Drawing.Image)
        Me.ActionButton.Location = New System.Drawing.Point(455, 149)
        Me.ActionButton.Name = "editprofile"
        Me.ActionButton.Size = New System.Drawing.Size(30, 22)
        Me.ActionButton.TabIndex = 23
        Me.HintToolTip.SetToolTip(Me.ActionButton, "Edit Profile")
        Me.ActionButton.UseVisualStyleBackColor = True
        Me.ActionButton.Visible = False
        '
        'fraCriteria
        '
        Me.fraCriteria.BackColor = System.Drawing.SystemColors.Control
        Me.fraCriteria.Controls.Add(Me.frCriteria1)
        Me.fraCriteria.Controls.Add(Me.frCriteria2)
        Me.fraCriteria.Cursor = System.Windows.Forms.Cursors.Default
        Me.fraCriteria.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraCriteria.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraCriteria.Location = New System.Drawing.Point(0, 73)
        Me.fraCriteria.Name = "fraCriteria"
        Me.fraCriteria.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraCriteria.Size = New System.Drawing.Size(612, 315)
        Me.fraCriteria.TabIndex = 17
        Me.fraCriteria.Text = "Select the criteria"
        '
        'frCriteria1
        '
        Me.frCriteria1.BackColor = System.Drawing.SystemColors.Control
        Me.frCriteria1.Controls.Add(Me.tvwCriteria1)
        Me.frCriteria1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.frCriteria1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frCriteria1.Location = New System.Drawing.Point(0, 0)
        Me.frCriteria1.Name = "frCriteria1"
        Me.frCriteria1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frCriteria1.Size = New System.Drawing.Size(292, 297)
        Me.frCriteria1.TabIndex = 52
        Me.frCriteria1.TabStop = False
        Me.frCriteria1.Text = "Frame2"
        '
        'tvwCriteria1
        '
        Me.tvwCriteria1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tvwCriteria1.CheckBoxes = True
        Me.tvwCriteria1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvwCriteria1.Indent = 20
        Me.tvwCriteria1.ItemHeight = 20
        Me.tvwCriteria1.Location = New System.Drawing.Point(8, 16)
        Me.tvwCriteria1.Name = "tvwCriteria1"
        Me.tvwCriteria1.Size = New System.Drawing.Size(284, 275)
        Me.tvwCriteria1.TabIndex = 53
        '
        'frCriteria2
        '
        Me.frCriteria2.BackColor = System.Drawing.SystemColors.Control
        Me.frCriteria2.Controls.Add(Me.optInput2)
        Me.frCriteria2.Controls.Add(Me.optInput1)
        Me.frCriteria2.Controls.Add(Me.txtInput)
        Me.frCriteria2.Controls.Add(Me.cboInput)
        Me.frCriteria2.Controls.Add(Me.optInput0)
        Me.frCriteria2.Controls.Add(Me.tvwCriteria2)
        Me.frCriteria2.Controls.Add(Me.lblInput)
        Me.frCriteria2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.frCriteria2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frCriteria2.Location = New System.Drawing.Point(298, 3)
        Me.frCriteria2.Name = "frCriteria2"
        Me.frCriteria2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frCriteria2.Size = New System.Drawing.Size(311, 300)
        Me.frCriteria2.TabIndex = 44
        Me.frCriteria2.TabStop = False
        Me.frCriteria2.Text = "Input Settings"
        '
        'optInput2
        '
        Me.optInput2.BackColor = System.Drawing.SystemColors.Control
        Me.optInput2.Cursor = System.Windows.Forms.Cursors.Default
        Me.optInput2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optInput2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optInput2.Location = New System.Drawing.Point(408, 72)
        Me.optInput2.Name = "optInput2"
        Me.optInput2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optInput2.Size = New System.Drawing.Size(97, 13)
        Me.optInput2.TabIndex = 49
        Me.optInput2.TabStop = True
        Me.optInput2.Text = "All"
        Me.optInput2.UseVisualStyleBackColor = False
        '
        'optInput1
        '
        Me.optInput1.BackColor = System.Drawing.SystemColors.Control
        Me.optInput1.Cursor = System.Windows.Forms.Cursors.Default
        Me.optInput1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optInput1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optInput1.Location = New System.Drawing.Point(408, 48)
        Me.optInput1.Name = "optInput1"
        Me.optInput1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optInput1.Size = New System.Drawing.Size(97, 13)
        Me.optInput1.TabIndex = 48
        Me.optInput1.TabStop = True
        Me.optInput1.Text = "Disabled"
        Me.optInput1.UseVisualStyleBackColor = False
        '
        'txtInput
        '
        Me.txtInput.AcceptsReturn = True
        Me.txtInput.BackColor = System.Drawing.SystemColors.Window
        Me.txtInput.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtInput.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtInput.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtInput.Location = New System.Drawing.Point(408, 147)
        Me.txtInput.MaxLength = 0
        Me.txtInput.Name = "txtInput"
        Me.txtInput.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtInput.Size = New System.Drawing.Size(121, 20)
        Me.txtInput.TabIndex = 47
        Me.txtInput.Text = "Text1"
        Me.txtInput.Visible = False
        '
        'cboInput
        '
        Me.cboInput.BackColor = System.Drawing.SystemColors.Window
        Me.cboInput.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboInput.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboInput.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboInput.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboInput.Location = New System.Drawing.Point(405, 192)
        Me.cboInput.Name = "cboInput"
        Me.cboInput.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboInput.Size = New System.Drawing.Size(129, 22)
        Me.cboInput.TabIndex = 46
        Me.cboInput.Visible = False
        '
        'optInput0
        '
        Me.optInput0.BackColor = System.Drawing.SystemColors.Control
        Me.optInput0.Checked = True
        Me.optInput0.Cursor = System.Windows.Forms.Cursors.Default
        Me.optInput0.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optInput0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optInput0.Location = New System.Drawing.Point(408, 24)
        Me.optInput0.Name = "optInput0"
        Me.optInput0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optInput0.Size = New System.Drawing.Size(97, 13)
        Me.optInput0.TabIndex = 45
        Me.optInput0.TabStop = True
        Me.optInput0.Text = "Enabled"
        Me.optInput0.UseVisualStyleBackColor = False
        '
        'tvwCriteria2
        '
        Me.tvwCriteria2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tvwCriteria2.CheckBoxes = True
        Me.tvwCriteria2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvwCriteria2.Indent = 20
        Me.tvwCriteria2.ItemHeight = 20
        Me.tvwCriteria2.Location = New System.Drawing.Point(8, 16)
        Me.tvwCriteria2.Name = "tvwCriteria2"
        Me.tvwCriteria2.Size = New System.Drawing.Size(297, 278)
        Me.tvwCriteria2.TabIndex = 50
        '
        'lblInput
        '
        Me.lblInput.AutoSize = True
        Me.lblInput.BackColor = System.Drawing.SystemColors.Control
        Me.lblInput.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblInput.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInput.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblInput.Location = New System.Drawing.Point(344, 147)
        Me.lblInput.Name = "lblInput"
        Me.lblInput.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblInput.Size = New System.Drawing.Size(58, 14)
        Me.lblInput.TabIndex = 51
        Me.lblInput.Text = "&Path         :"
        Me.lblInput.Visible = False
        '
        'fraGroupsList
        '
        Me.fraGroupsList.BackColor = System.Drawing.SystemColors.Control
        Me.fraGroupsList.Controls.Add(Me.cmdRemove)
        Me.fraGroupsList.Controls.Add(Me.Frame_2)
        Me.fraGroupsList.Controls.Add(Me.Frame3)
        Me.fraGroupsList.Controls.Add(Me.cmdAdd)
        Me.fraGroupsList.Controls.Add(Me.tvwAccounts)
        Me.fraGroupsList.Cursor = System.Windows.Forms.Cursors.Default
        Me.fraGroupsList.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraGroupsList.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraGroupsList.Location = New System.Drawing.Point(0, 73)
        Me.fraGroupsList.Name = "fraGroupsList"
        Me.fraGroupsList.Size = New System.Drawing.Size(612, 268)
        Me.fraGroupsList.TabIndex = 55
        '
        'cmdRemove
        '
        Me.cmdRemove.BackColor = System.Drawing.SystemColors.Control
        Me.cmdRemove.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdRemove.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdRemove.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdRemove.Location = New System.Drawing.Point(391, 235)
        Me.cmdRemove.Name = "cmdRemove"
        Me.cmdRemove.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdRemove.Size = New System.Drawing.Size(67, 22)
        Me.cmdRemove.TabIndex = 70
        Me.cmdRemove.Text = "&Remove"
        Me.cmdRemove.UseVisualStyleBackColor = True
        '
        'Frame_2
        '
        Me.Frame_2.BackColor = System.Drawing.SystemColors.Control
        Me.Frame_2.Controls.Add(Me.Frame2)
        Me.Frame_2.Controls.Add(Me.txtDomName)
        Me.Frame_2.Controls.Add(Me.optDom0)
        Me.Frame_2.Controls.Add(Me.optDom1)
        Me.Frame_2.Controls.Add(Me.lblName)
        Me.Frame_2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Frame_2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame_2.Location = New System.Drawing.Point(4, 8)
        Me.Frame_2.Name = "Frame_2"
        Me.Frame_2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame_2.Size = New System.Drawing.Size(381, 61)
        Me.Frame_2.TabIndex = 57
        Me.Frame_2.TabStop = False
        Me.Frame_2.Text = "Specify Domain/Server Name"
        '
        'Frame2
        '
        Me.Frame2.BackColor = System.Drawing.SystemColors.Control
        Me.Frame2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Frame2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Frame2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame2.Location = New System.Drawing.Point(130, 84)
        Me.Frame2.Name = "Frame2"
        Me.Frame2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame2.Size = New System.Drawing.Size(277, 13)
        Me.Frame2.TabIndex = 61
        '
        'txtDomName
        '
        Me.txtDomName.AcceptsReturn = True
        Me.txtDomName.BackColor = System.Drawing.SystemColors.Window
        Me.txtDomName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtDomName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDomName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtDomName.Location = New System.Drawing.Point(132, 34)
        Me.txtDomName.MaxLength = 0
        Me.txtDomName.Name = "txtDomName"
        Me.txtDomName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtDomName.Size = New System.Drawing.Size(239, 21)
        Me.txtDomName.TabIndex = 60
        '
        'optDom0
        '
        Me.optDom0.AutoSize = True
        Me.optDom0.BackColor = System.Drawing.SystemColors.Control
        Me.optDom0.Cursor = System.Windows.Forms.Cursors.Default
        Me.optDom0.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optDom0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optDom0.Location = New System.Drawing.Point(132, 16)
        Me.optDom0.Name = "optDom0"
        Me.optDom0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optDom0.Size = New System.Drawing.Size(60, 17)
        Me.optDom0.TabIndex = 58
        Me.optDom0.TabStop = True
        Me.optDom0.Text = "Doma&in"
        Me.optDom0.UseVisualStyleBackColor = False
        '
        'optDom1
        '
        Me.optDom1.AutoSize = True
        Me.optDom1.BackColor = System.Drawing.SystemColors.Control
        Me.optDom1.Cursor = System.Windows.Forms.Cursors.Default
        Me.optDom1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optDom1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optDom1.Location = New System.Drawing.Point(234, 16)
        Me.optDom1.Name = "optDom1"
        Me.optDom1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optDom1.Size = New System.Drawing.Size(57, 17)
        Me.optDom1.TabIndex = 59
        Me.optDom1.TabStop = True
        Me.optDom1.Text = "Ser&ver"
        Me.optDom1.UseVisualStyleBackColor = False
        '
        'lblName
        '
        Me.lblName.AutoSize = True
        Me.lblName.BackColor = System.Drawing.SystemColors.Control
        Me.lblName.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblName.Location = New System.Drawing.Point(10, 34)
        Me.lblName.Name = "lblName"
        Me.lblName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblName.Size = New System.Drawing.Size(108, 13)
        Me.lblName.TabIndex = 63
        Me.lblName.Text = "Domain/Server Name"
        '
        'Frame3
        '
        Me.Frame3.BackColor = System.Drawing.SystemColors.Control
        Me.Frame3.Controls.Add(Me.txtAcctName)
        Me.Frame3.Controls.Add(Me.optAcctType2)
        Me.Frame3.Controls.Add(Me.optAcctType1)
        Me.Frame3.Controls.Add(Me.optAcctType0)
        Me.Frame3.Controls.Add(Me.Label4)
        Me.Frame3.Controls.Add(Me.Label2)
        Me.Frame3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Frame3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame3.Location = New System.Drawing.Point(4, 67)
        Me.Frame3.Name = "Frame3"
        Me.Frame3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame3.Size = New System.Drawing.Size(381, 68)
        Me.Frame3.TabIndex = 62
        Me.Frame3.TabStop = False
        Me.Frame3.Text = "Account Info."
        '
        'txtAcctName
        '
        Me.txtAcctName.AcceptsReturn = True
        Me.txtAcctName.BackColor = System.Drawing.SystemColors.Window
        Me.txtAcctName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtAcctName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAcctName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtAcctName.Location = New System.Drawing.Point(134, 16)
        Me.txtAcctName.MaxLength = 0
        Me.txtAcctName.Name = "txtAcctName"
        Me.txtAcctName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtAcctName.Size = New System.Drawing.Size(237, 21)
        Me.txtAcctName.TabIndex = 64
        '
        'optAcctType2
        '
        Me.optAcctType2.BackColor = System.Drawing.SystemColors.Control
        Me.optAcctType2.Cursor = System.Windows.Forms.Cursors.Default
        Me.optAcctType2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optAcctType2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optAcctType2.Location = New System.Drawing.Point(322, 44)
        Me.optAcctType2.Name = "optAcctType2"
        Me.optAcctType2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optAcctType2.Size = New System.Drawing.Size(53, 18)
        Me.optAcctType2.TabIndex = 67
        Me.optAcctType2.TabStop = True
        Me.optAcctType2.Text = "&User"
        Me.optAcctType2.UseVisualStyleBackColor = False
        Me.optAcctType2.Visible = False
        '
        'optAcctType1
        '
        Me.optAcctType1.BackColor = System.Drawing.SystemColors.Control
        Me.optAcctType1.Cursor = System.Windows.Forms.Cursors.Default
        Me.optAcctType1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optAcctType1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optAcctType1.Location = New System.Drawing.Point(234, 44)
        Me.optAcctType1.Name = "optAcctType1"
        Me.optAcctType1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optAcctType1.Size = New System.Drawing.Size(82, 17)
        Me.optAcctType1.TabIndex = 66
        Me.optAcctType1.TabStop = True
        Me.optAcctType1.Text = "Lo&cal Group"
        Me.optAcctType1.UseVisualStyleBackColor = False
        '
        'optAcctType0
        '
        Me.optAcctType0.BackColor = System.Drawing.SystemColors.Control
        Me.optAcctType0.Cursor = System.Windows.Forms.Cursors.Default
        Me.optAcctType0.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optAcctType0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optAcctType0.Location = New System.Drawing.Point(132, 44)
        Me.optAcctType0.Name = "optAcctType0"
        Me.optAcctType0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optAcctType0.Size = New System.Drawing.Size(97, 18)
        Me.optAcctType0.TabIndex = 65
        Me.optAcctType0.TabStop = True
        Me.optAcctType0.Text = "Gl&obal Group"
        Me.optAcctType0.UseVisualStyleBackColor = False
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.BackColor = System.Drawing.SystemColors.Control
        Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.Location = New System.Drawing.Point(8, 42)
        Me.Label4.Name = "Label4"
        Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label4.Size = New System.Drawing.Size(73, 13)
        Me.Label4.TabIndex = 56
        Me.Label4.Text = "Account Type"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(8, 20)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(76, 13)
        Me.Label2.TabIndex = 55
        Me.Label2.Text = "Account Name"
        '
        'cmdAdd
        '
        Me.cmdAdd.BackColor = System.Drawing.SystemColors.Control
        Me.cmdAdd.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdAdd.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAdd.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdAdd.Location = New System.Drawing.Point(391, 113)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdAdd.Size = New System.Drawing.Size(67, 22)
        Me.cmdAdd.TabIndex = 68
        Me.cmdAdd.Text = "&Add to list"
        Me.cmdAdd.UseVisualStyleBackColor = True
        '
        'tvwAccounts
        '
        Me.tvwAccounts.CheckBoxes = True
        Me.tvwAccounts.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvwAccounts.HideSelection = False
        Me.tvwAccounts.Indent = 20
        Me.tvwAccounts.ItemHeight = 20
        Me.tvwAccounts.Location = New System.Drawing.Point(8, 141)
        Me.tvwAccounts.Name = "tvwAccounts"
        Me.tvwAccounts.Size = New System.Drawing.Size(381, 116)
        Me.tvwAccounts.TabIndex = 69
        '
        'lblInfo
        '
        Me.lblInfo.BackColor = System.Drawing.Color.White
        Me.lblInfo.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInfo.Location = New System.Drawing.Point(3, 0)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(85, 22)
        Me.lblInfo.TabIndex = 56
        Me.lblInfo.Text = "Step 2 of 3"
        Me.lblInfo.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'fraReportSelection
        '
        Me.fraReportSelection.BackColor = System.Drawing.SystemColors.Control
        Me.fraReportSelection.Controls.Add(Me.tvwBuiltinReports)
        Me.fraReportSelection.Cursor = System.Windows.Forms.Cursors.Default
        Me.fraReportSelection.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraReportSelection.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraReportSelection.Location = New System.Drawing.Point(0, 73)
        Me.fraReportSelection.Name = "fraReportSelection"
        Me.fraReportSelection.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraReportSelection.Size = New System.Drawing.Size(623, 325)
        Me.fraReportSelection.TabIndex = 57
        Me.fraReportSelection.Text = "Domains/Servers: "
        '
        'tvwBuiltinReports
        '
        Me.tvwBuiltinReports.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvwBuiltinReports.HideSelection = False
        Me.tvwBuiltinReports.Indent = 20
        Me.tvwBuiltinReports.ItemHeight = 20
        Me.tvwBuiltinReports.Location = New System.Drawing.Point(12, 8)
        Me.tvwBuiltinReports.Name = "tvwBuiltinReports"
        Me.tvwBuiltinReports.Size = New System.Drawing.Size(605, 310)
        Me.tvwBuiltinReports.TabIndex = 21
        '
        'frmBRWizard
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(623, 432)
        Me.Controls.Add(Me.fraServer)
        Me.Controls.Add(Me.fraCriteria)
        Me.Controls.Add(Me.fraReportSelection)
        Me.Controls.Add(Me.fraGroupsList)
        Me.Controls.Add(Me.lblInfo)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.ButtonLayoutPanel)
        Me.Controls.Add(Me.MainLayoutPanel)
        Me.Controls.Add(Me.FooterPicture)
        Me.Controls.Add(Me.lblDescription)
        Me.Controls.Add(Me.HeaderLabel)
        Me.Controls.Add(Me.HeaderPicture)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmBRWizard"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmBRWizard"
        CType(Me.HeaderPicture, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FooterPicture, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraServer.ResumeLayout(False)
        Me.DetailPanel.ResumeLayout(False)
        CType(Me.ReportGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.BottomPanel.ResumeLayout(False)
        Me.BottomPanel.PerformLayout()
        Me.fraCriteria.ResumeLayout(False)
        Me.frCriteria1.ResumeLayout(False)
        Me.frCriteria2.ResumeLayout(False)
        Me.frCriteria2.PerformLayout()
        Me.fraGroupsList.ResumeLayout(False)
        Me.Frame_2.ResumeLayout(False)
        Me.Frame_2.PerformLayout()
        Me.Frame3.ResumeLayout(False)
        Me.Frame3.PerformLayout()
        Me.fraReportSelection.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
