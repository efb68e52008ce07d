Namespace NtfsSecurityReports
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FieldSelectionForm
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Public ToolTip1 As System.Windows.Forms.ToolTip
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FieldSelectionForm))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.CmdOk = New System.Windows.Forms.Button
        Me.CmdCancel = New System.Windows.Forms.Button
        Me.CmdSelectAll = New System.Windows.Forms.Button
        Me.CmdClearAll = New System.Windows.Forms.Button
        Me.FieldList = New System.Windows.Forms.ListView
        Me.FieldColumn = New System.Windows.Forms.ColumnHeader
        Me.SuspendLayout()
        '
        'CmdOk
        '
        Me.CmdOk.BackColor = System.Drawing.SystemColors.Control
        Me.CmdOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.CmdOk.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CmdOk.Location = New System.Drawing.Point(162, 196)
        Me.CmdOk.Name = "CmdOk"
        Me.CmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CmdOk.Size = New System.Drawing.Size(65, 23)
        Me.CmdOk.TabIndex = 3
        Me.CmdOk.Text = "&OK"
        Me.CmdOk.UseVisualStyleBackColor = True
        '
        'CmdCancel
        '
        Me.CmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.CmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.CmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CmdCancel.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CmdCancel.Location = New System.Drawing.Point(228, 196)
        Me.CmdCancel.Name = "CmdCancel"
        Me.CmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CmdCancel.Size = New System.Drawing.Size(65, 23)
        Me.CmdCancel.TabIndex = 4
        Me.CmdCancel.Text = "&Cancel"
        Me.CmdCancel.UseVisualStyleBackColor = True
        '
        'CmdSelectAll
        '
        Me.CmdSelectAll.BackColor = System.Drawing.SystemColors.Control
        Me.CmdSelectAll.Cursor = System.Windows.Forms.Cursors.Default
        Me.CmdSelectAll.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdSelectAll.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CmdSelectAll.Location = New System.Drawing.Point(2, 196)
        Me.CmdSelectAll.Name = "CmdSelectAll"
        Me.CmdSelectAll.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CmdSelectAll.Size = New System.Drawing.Size(65, 23)
        Me.CmdSelectAll.TabIndex = 1
        Me.CmdSelectAll.Text = "&Select All"
        Me.CmdSelectAll.UseVisualStyleBackColor = True
        '
        'CmdClearAll
        '
        Me.CmdClearAll.BackColor = System.Drawing.SystemColors.Control
        Me.CmdClearAll.Cursor = System.Windows.Forms.Cursors.Default
        Me.CmdClearAll.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdClearAll.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CmdClearAll.Location = New System.Drawing.Point(68, 196)
        Me.CmdClearAll.Name = "CmdClearAll"
        Me.CmdClearAll.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CmdClearAll.Size = New System.Drawing.Size(65, 23)
        Me.CmdClearAll.TabIndex = 2
        Me.CmdClearAll.Text = "Clear &All"
        Me.CmdClearAll.UseVisualStyleBackColor = True
        '
        'FieldList
        '
        Me.FieldList.CheckBoxes = True
        Me.FieldList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.FieldColumn})
        Me.FieldList.FullRowSelect = True
        Me.FieldList.HideSelection = False
        Me.FieldList.Location = New System.Drawing.Point(2, 1)
        Me.FieldList.Name = "LstFields"
        Me.FieldList.Size = New System.Drawing.Size(291, 189)
        Me.FieldList.TabIndex = 5
        Me.FieldList.UseCompatibleStateImageBehavior = False
        Me.FieldList.View = System.Windows.Forms.View.Details
        '
        'FieldColumn
        '
        Me.FieldColumn.Text = "Fields"
        Me.FieldColumn.Width = 289
        '
        'frmBuiltinCustomView
        '
        Me.AcceptButton = Me.CmdOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.CmdCancel
        Me.ClientSize = New System.Drawing.Size(296, 222)
        Me.Controls.Add(Me.FieldList)
        Me.Controls.Add(Me.CmdOk)
        Me.Controls.Add(Me.CmdCancel)
        Me.Controls.Add(Me.CmdSelectAll)
        Me.Controls.Add(Me.CmdClearAll)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.SystemColors.WindowText
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmBuiltinCustomView"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Add/Remove columns"
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents CmdOk As System.Windows.Forms.Button
    Public WithEvents CmdCancel As System.Windows.Forms.Button
    Public WithEvents CmdSelectAll As System.Windows.Forms.Button
    Public WithEvents CmdClearAll As System.Windows.Forms.Button
    Friend WithEvents FieldList As System.Windows.Forms.ListView
    Friend WithEvents FieldColumn As System.Windows.Forms.ColumnHeader
End Class
End Namespace
