''' <summary>
''' Asks for the password of a saved connection whose password is not stored.
''' </summary>
Public Class frmPasswordConnect
    Inherits Form

    Friend txtPassword As New TextBox With {.UseSystemPasswordChar = True, .Location = New Point(100, 64), .Width = 220}
    Private lblTarget As New Label With {.Location = New Point(12, 12), .Size = New Size(310, 40)}
    Private mstrTarget As String
    Private mstrUserName As String

    Public Sub New(ByVal strTarget As String, ByVal strUserName As String)
        mstrTarget = strTarget
        mstrUserName = strUserName
        Dim cmdOK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(166, 100)}
        Dim cmdCancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Location = New Point(247, 100)}
        Text = "Enter password"
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(334, 134)
        AcceptButton = cmdOK
        CancelButton = cmdCancel
        Controls.AddRange(New Control() {lblTarget, New Label With {.Text = "Password:", .Location = New Point(12, 67), .AutoSize = True}, txtPassword, cmdOK, cmdCancel})
    End Sub

    ''' <summary>True when the connection is to a forest's domain controller rather than a domain.</summary>
    Public Property IsForestEnum As Boolean

    Private Sub frmPasswordConnect_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        lblTarget.Text = String.Format("Enter the password of '{0}' to connect to the {1} '{2}'.", mstrUserName, If(IsForestEnum, "domain controller", "domain"), mstrTarget)
    End Sub
End Class

''' <summary>
''' The connection dialog for one domain (DomainToProcess): frmEnumeration in edit mode for the
''' saved connection, with a Delete button that removes it when ShowDelete is set.
''' </summary>
Public Class frmConnectionManager
    Inherits frmEnumeration

    Private WithEvents cmdDelete As New Button With {.Text = "&Delete", .Visible = False}

    Public Property ShowDelete As Boolean

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        Dim drConnection As DataRow = Nothing
        If ADConnectionManager.ConnectionTable.PrimaryKey.Length > 0 Then drConnection = ADConnectionManager.ConnectionTable.Rows.Find(DomainToProcess)
        If drConnection IsNot Nothing Then
            ConnectInfo = New ConnectionSelInfo With {.OperationMode = frmEnumeration.Mode.Edit, .DomainName = DomainToProcess,
                .Connect = CBool(drConnection("Is LogonContext")), .UserName = drConnection("User Name").ToString(), .StoreApplet = CBool(drConnection("Is Credential Saved"))}
        Else
            txtDomainName.Text = DomainToProcess
        End If
        cmdDelete.Size = cmdCancel.Size
        cmdDelete.Location = New Point(cmdOK.Left - cmdDelete.Width - 6, cmdOK.Top)
        cmdDelete.Visible = ShowDelete AndAlso drConnection IsNot Nothing
        Controls.Add(cmdDelete)
        MyBase.OnLoad(e)
    End Sub

    Private Sub cmdDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdDelete.Click
        Dim blnDeleted As Boolean
        ADConnectionManager.DeleteConnectionEntry(DomainToProcess, HideGrid, blnDeleted)
        If blnDeleted Then
            DialogResult = DialogResult.Cancel
            Close()
        End If
    End Sub
End Class

''' <summary>
''' Adds (OperationMode 0) or edits (1, from ConnectInfo) the connection to a forest through one
''' of its domain controllers, and saves it in the forest connection table.
''' </summary>
Public Class frmForestEnumeration
    Inherits Form

    Private txtDCName As New TextBox With {.Location = New Point(130, 12), .Width = 220}
    Private WithEvents chkConnectas As New CheckBox With {.Text = "Log on using current user", .Location = New Point(15, 42), .Width = 300, .Checked = True}
    Private cboUserName As New ComboBox With {.Location = New Point(130, 70), .Width = 220}
    Private txtPassword As New TextBox With {.Location = New Point(130, 100), .Width = 220, .UseSystemPasswordChar = True}
    Private chkStoreApplet As New CheckBox With {.Text = "Store the password", .Location = New Point(15, 130), .Width = 300, .Checked = True}
    Private WithEvents cmdOK As New Button With {.Text = "OK", .Location = New Point(194, 164)}
    Private mConnectInfo As ForestConnectSelInfo

    Public Sub New()
        Dim cmdCancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Location = New Point(275, 164)}
        Text = "Forest connection"
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(364, 198)
        AcceptButton = cmdOK
        CancelButton = cmdCancel
        Controls.AddRange(New Control() {New Label With {.Text = "Domain controller:", .Location = New Point(12, 15), .AutoSize = True}, txtDCName, chkConnectas,
            New Label With {.Text = "User name:", .Location = New Point(12, 73), .AutoSize = True}, cboUserName,
            New Label With {.Text = "Password:", .Location = New Point(12, 103), .AutoSize = True}, txtPassword, chkStoreApplet, cmdOK, cmdCancel})
    End Sub

    Public Property OperationMode As Integer

    Public Property ConnectInfo As ForestConnectSelInfo
        Get
            Return mConnectInfo
        End Get
        Set(ByVal value As ForestConnectSelInfo)
            mConnectInfo = value
            OperationMode = value.OperationMode
        End Set
    End Property

    Private Sub frmForestEnumeration_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        LoadExistingProfiles(cboUserName)
        If OperationMode = frmEnumeration.Mode.Edit AndAlso mConnectInfo IsNot Nothing Then
            txtDCName.Text = mConnectInfo.DCName
            txtDCName.ReadOnly = True
            chkConnectas.Checked = mConnectInfo.Connect
            If Not mConnectInfo.Connect Then
                cboUserName.Text = mConnectInfo.UserName
                chkStoreApplet.Checked = mConnectInfo.StoreApplet
                txtPassword.Text = ProfileManagment.GetPasswordForProfile(mConnectInfo.UserName)
            End If
        End If
        chkConnectas_CheckedChanged(sender, e)
    End Sub

    Private Sub chkConnectas_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkConnectas.CheckedChanged
        cboUserName.Enabled = Not chkConnectas.Checked
        txtPassword.Enabled = Not chkConnectas.Checked
        chkStoreApplet.Enabled = Not chkConnectas.Checked
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        Dim strDCName As String = txtDCName.Text.Trim()
        Dim blnIsLocal As Boolean = chkConnectas.Checked
        Dim strUserName As String = If(blnIsLocal, My.User.Name, cboUserName.Text.Trim())
        Dim strPassword As String = If(blnIsLocal, String.Empty, txtPassword.Text)
        If String.IsNullOrEmpty(strDCName) OrElse (Not blnIsLocal AndAlso (String.IsNullOrEmpty(strUserName) OrElse String.IsNullOrWhiteSpace(strPassword))) Then
            MessageBox.Show(Me, "Enter the domain controller name and the credentials to connect with.", GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        If ADConnectionManager.MakeForestBinding(strDCName, strUserName, strPassword, blnIsLocal, Me) Then
            If Not blnIsLocal AndAlso chkStoreApplet.Checked Then ProfileManagment.AddProfile(strUserName, strPassword)
            If ADConnectionManager.SaveInForestConnectionTable(Me, strDCName, 0, blnIsLocal, strUserName, chkStoreApplet.Checked, "Connected", strPassword, OperationMode = frmEnumeration.Mode.Edit) Then
                DialogResult = DialogResult.OK
                Close()
            End If
        End If
    End Sub
End Class

''' <summary>The saved forest connections, with adding, editing and deleting them.</summary>
Public Class frmForestManager
    Inherits Form

    Private dgConnections As New DataGridView With {.Location = New Point(12, 12), .Size = New Size(460, 200), .ReadOnly = True, .AllowUserToAddRows = False,
                                                    .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .MultiSelect = False}
    Private WithEvents cmdAdd As New Button With {.Text = "&Add", .Location = New Point(154, 222)}
    Private WithEvents cmdEdit As New Button With {.Text = "&Edit", .Location = New Point(235, 222)}
    Private WithEvents cmdDelete As New Button With {.Text = "&Delete", .Location = New Point(316, 222)}

    Public Sub New()
        Dim cmdClose As New Button With {.Text = "Close", .DialogResult = DialogResult.OK, .Location = New Point(397, 222)}
        Text = "Forest connections"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(484, 256)
        CancelButton = cmdClose
        Controls.AddRange(New Control() {dgConnections, cmdAdd, cmdEdit, cmdDelete, cmdClose})
    End Sub

    Private ReadOnly Property SelectedDCName As String
        Get
            If dgConnections.SelectedRows.Count = 0 Then Return String.Empty
            Return dgConnections.SelectedRows(0).Cells(0).Value.ToString()
        End Get
    End Property

    Private Sub frmForestManager_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ADConnectionManager.LoadExistingForestConnection(dgConnections)
    End Sub

    Private Sub cmdAdd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdAdd.Click
        ADConnectionManager.MakeNewForestConnection(dgConnections)
    End Sub

    Private Sub cmdEdit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdEdit.Click
        If SelectedDCName <> String.Empty Then ADConnectionManager.EditExistingForestConnection(SelectedDCName, dgConnections)
    End Sub

    Private Sub cmdDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdDelete.Click
        If SelectedDCName <> String.Empty Then ADConnectionManager.DeleteForestConnectionEntry(SelectedDCName, dgConnections)
    End Sub
End Class

''' <summary>
''' Lists the domains of the current forest or of a connected one, and adds the checked domains to
''' the domain connections with that forest connection's logon.
''' </summary>
Public Class frmAddDomainsFromForest
    Inherits Form

    Private WithEvents cboForest As New ComboBox With {.Location = New Point(130, 12), .Width = 250, .DropDownStyle = ComboBoxStyle.DropDownList}
    Private lstDomains As New CheckedListBox With {.Location = New Point(12, 44), .Size = New Size(368, 180), .CheckOnClick = True}
    Private WithEvents cmdOK As New Button With {.Text = "OK", .Location = New Point(224, 234)}
    Private mdctDomains As New Dictionary(Of String, String)
    Private Const CURRENT_FOREST As String = "(Current forest)"

    Public Sub New()
        Dim cmdCancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Location = New Point(305, 234)}
        Text = "Add domains from forest"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(392, 268)
        CancelButton = cmdCancel
        Controls.AddRange(New Control() {New Label With {.Text = "Forest:", .Location = New Point(12, 15), .AutoSize = True}, cboForest, lstDomains, cmdOK, cmdCancel})
    End Sub

    Private Sub frmAddDomainsFromForest_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        cboForest.Items.Add(CURRENT_FOREST)
        For Each drForest As DataRow In ADConnectionManager.ForestConnectionTable.Rows
            cboForest.Items.Add(drForest("DC Name").ToString())
        Next
        cboForest.SelectedIndex = 0
    End Sub

    Private Sub GetForestLogon(ByVal strDCName As String, ByRef blnIsLocal As Boolean, ByRef strUserName As String, ByRef strPassword As String)
        blnIsLocal = True
        strUserName = String.Empty
        strPassword = String.Empty
        If strDCName = String.Empty Then Exit Sub
        ADConnectionManager.FindLogonContextFromForestConnectionTable(strDCName, blnIsLocal)
        If Not blnIsLocal Then
            strUserName = ADConnectionManager.ForestConnectionTable.Rows.Find(strDCName)("User Name").ToString()
            ADConnectionManager.FindCredentialsofForestConnectionManager(strDCName, strUserName, strPassword)
        End If
    End Sub

    Private ReadOnly Property SelectedDCName As String
        Get
            Return If(cboForest.SelectedIndex <= 0, String.Empty, cboForest.Text)
        End Get
    End Property

    Private Sub cboForest_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboForest.SelectedIndexChanged
        Dim blnIsLocal As Boolean
        Dim strUserName As String = String.Empty
        Dim strPassword As String = String.Empty
        GetForestLogon(SelectedDCName, blnIsLocal, strUserName, strPassword)
        Cursor = Cursors.WaitCursor
        mdctDomains = ADConnectionManager.GetADDomainListFromForest(SelectedDCName = String.Empty, SelectedDCName, strUserName, strPassword, Me)
        Cursor = Cursors.Default
        lstDomains.Items.Clear()
        If mdctDomains IsNot Nothing Then lstDomains.Items.AddRange(mdctDomains.Keys.ToArray())
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        Dim blnIsLocal As Boolean
        Dim strUserName As String = String.Empty
        Dim strPassword As String = String.Empty
        GetForestLogon(SelectedDCName, blnIsLocal, strUserName, strPassword)
        For Each strDomain As String In lstDomains.CheckedItems
            ADConnectionManager.SaveInConnectionTableForEnumDomains(strDomain, mdctDomains(strDomain), 0, blnIsLocal, strUserName, Not blnIsLocal, "Connected", strPassword)
        Next
        DialogResult = If(lstDomains.CheckedItems.Count > 0, DialogResult.OK, DialogResult.Cancel)
        Close()
    End Sub
End Class
