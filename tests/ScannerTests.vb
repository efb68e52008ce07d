Imports System.IO
Imports System.Windows.Forms
Imports NTFSAuditorManager
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSuiteDomainScanner
Imports Xunit

' 022: the share scan-profile editor typed into, imported into, saved to the local database and
' read back through ShareProfile. A UNC path \\localhost\x is the folder /localhost/x under
' MONO_IOMAP, so the share the test names is made there.
Public Class ScannerTests

    Private Shared Function Find(Of T As Control)(ByVal frm As Form, ByVal strName As String) As T
        Return CType(frm.Controls.Find(strName, True)(0), T)
    End Function

    <Fact>
    Public Sub ShareProfileTypedAndImportedIsSavedAndReadBack()
        Dim strData As String = Path.Combine(Path.GetTempPath(), "scanner-" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(strData)
        Dim objData As New DataHandler()
        objData.GStr_Path = strData
        Assert.True(objData.CheckDb("SavedShareProfile"))

        Dim strShare As String = "/localhost/scanner-" & Guid.NewGuid().ToString("N")
        Directory.CreateDirectory(strShare & "/typed")
        Directory.CreateDirectory(strShare & "/imported")
        Dim strUnc As String = "\" & strShare.Replace("/", "\")
        Dim strList As String = Path.Combine(strData, "paths.txt")
        File.WriteAllText(strList, strUnc & "\imported" & vbCrLf & "not-a-unc-path" & vbCrLf)
        Try
            Dim objInfo As New ShareProfileInfo With {.DatabasePath = objData.DbName("SavedShareProfile"), .MDBDatabasePath = objData.DbName("SavedShareProfile"), .OperationMode = ShareProfileInfo.Modes.Create}
            Using frm As New frmShareProfile(objInfo)
                frm.Show()
                Find(Of TextBox)(frm, "txtProfileName").Text = "Finance"
                Find(Of TextBox)(frm, "txtFolderPath").Text = strUnc & "\typed"
                Find(Of Button)(frm, "cmdAddFolder").PerformClick()
                Assert.True(frm.ImportUNCFolderPathListFromFile(strList))
                Find(Of Button)(frm, "cmdOK").PerformClick()
                Assert.Equal(DialogResult.OK, frm.DialogResult)
            End Using

            Dim lstShares As New List(Of ShareDomainWrapper)
            Dim objProfile As New ShareProfile With {.AppPath = strData}
            Assert.True(objProfile.GetProfileDetails("Finance", lstShares))
            Assert.Equal({strUnc & "\typed", strUnc & "\imported"}, lstShares.Select(Function(s) s.SharePath).ToArray())
            Assert.Equal(Environment.UserDomainName.ToUpperInvariant(), lstShares(0).DomainName)
        Finally
            Directory.Delete(strShare, True)
        End Try
    End Sub

    <Fact>
    Public Sub UserProfileTypedInTheWizardIsSavedAndReadBack()
        Dim strData As String = Path.Combine(Path.GetTempPath(), "scanner-" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(strData)
        Dim objData As New DataHandler()
        objData.GStr_Path = strData
        Assert.True(objData.CheckDb("SavedUserProfile"))

        Dim objInfo As New UserProfileInfo With {.DatabasePath = objData.DbName("SavedUserProfile"), .AppPath = strData}
        Using frm As New frmAccountProfile(objInfo)
            frm.Show()
            Find(Of Button)(frm, "cmdNext").PerformClick()
            Find(Of TextBox)(frm, "txtProfileName").Text = "Admins"
            Find(Of TextBox)(frm, "txtSpecifyAccountName").Text = "BUILTIN\Administrators"
            Find(Of Button)(frm, "cmdAddAccount").PerformClick()
            Find(Of Button)(frm, "cmdFinish").PerformClick()
            Assert.Equal(DialogResult.OK, frm.DialogResult)
        End Using

        Dim dctAccounts As New Dictionary(Of String, List(Of String))
        Dim objProfile As New UserProfile With {.AppPath = strData}
        Assert.True(objProfile.GetProfileDetails("Admins", dctAccounts))
        Assert.Equal({"BUILTIN\Administrators"}, dctAccounts.Keys.ToArray())
    End Sub

    <Fact>
    Public Sub UserProfileEditedWithATypedInAccountKeepsItsRow()
        ' Edit mode shows the accounts as the page stored them: a typed-in account has an empty list.
        Dim strData As String = Path.Combine(Path.GetTempPath(), "scanner-" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(strData)
        Dim objData As New DataHandler()
        objData.GStr_Path = strData
        Assert.True(objData.CheckDb("SavedUserProfile"))

        Dim objInfo As New UserProfileInfo With {.DatabasePath = objData.DbName("SavedUserProfile"), .AppPath = strData, .OperationMode = 1, .ProfileName = "Admins"}
        objInfo.SelectedUserAccounts.Add("BUILTIN\Administrators", New List(Of String))
        Using frm As New frmAccountProfile(objInfo)
            frm.Show()
            Find(Of Button)(frm, "cmdNext").PerformClick()
            Dim grdAccounts As DataGridView = Find(Of DataGridView)(frm, "grdSelectedAccounts")
            Assert.Equal({"BUILTIN\Administrators", "", "Remove"}, grdAccounts.Rows(0).Cells.Cast(Of DataGridViewCell).Select(Function(c) CStr(c.Value)).ToArray())
            Find(Of Button)(frm, "cmdFinish").PerformClick()
            Assert.Equal(DialogResult.OK, frm.DialogResult)
        End Using

        Dim dctAccounts As New Dictionary(Of String, List(Of String))
        Dim objProfile As New UserProfile With {.AppPath = strData}
        Assert.True(objProfile.GetProfileDetails("Admins", dctAccounts))
        Assert.Equal({"BUILTIN\Administrators"}, dctAccounts.Keys.ToArray())
    End Sub

    <Fact>
    Public Sub AccountPickerFilledAgainListsEachDomainOnce()
        ' The account picker's network tree lists the domains of NTFSSAMain.lst under "Domains";
        ' filling it again, as Add domain's OK does, adds no second node for a domain.
        TestData.NewSuiteDataFolder("ScannerTests")
        mGlob.CheckandCreateDatabaseSettings(Path.Combine(mGlob.CurrentPath("Settings", True), "SQLServerDetails.xml"), "MDB", True, "", "", 0, False, ADConnectionManager.LastlogonFilterDate, ADConnectionManager.IncludeLastlogonFilterDate, "ShowAll", False, True, False, False)
        ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess
        Dim objData As New DataHandler()
        objData.GStr_Path = mGlob.CurrentPath("", True)
        Assert.True(objData.CheckDb("DomainList"))
        Dim objConn As Object = Nothing
        Assert.True(mGlob.OpenConnection(objConn, objData.DbName("DomainList")))
        objConn.Execute("INSERT INTO [tblDomains] ([Domain Name]) VALUES ('CORP')")
        objConn.Close()
        Using frm As New frmAccLoadDlg()
            frm.Show()
            frm.FillTreeWithDomainsEXWithSeperator(frm.tvwUserListServers, False, False, "unchecked", False)
            Assert.Equal({"CORP"}, frm.tvwUserListServers.Nodes("Slash").Nodes.Cast(Of TreeNode).Select(Function(objNode) objNode.Text).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub ShareProfileRefusedUnderSqlBackEndKeepsItsAccessCopy()
        Dim strData As String = Path.Combine(Path.GetTempPath(), "scanner-" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(strData)
        Dim objData As New DataHandler()
        objData.GStr_Path = strData
        Assert.True(objData.CheckDb("SavedShareProfile"))
        Dim strShare As String = "/localhost/scanner-" & Guid.NewGuid().ToString("N")
        Directory.CreateDirectory(strShare)
        Dim strUnc As String = "\" & strShare.Replace("/", "\")
        Try
            Using frm As New frmShareProfile(New ShareProfileInfo With {.DatabasePath = objData.DbName("SavedShareProfile"), .MDBDatabasePath = objData.DbName("SavedShareProfile"), .OperationMode = ShareProfileInfo.Modes.Create})
                frm.Show()
                Find(Of TextBox)(frm, "txtProfileName").Text = "Finance"
                Find(Of TextBox)(frm, "txtFolderPath").Text = strUnc
                Find(Of Button)(frm, "cmdAddFolder").PerformClick()
                Find(Of Button)(frm, "cmdOK").PerformClick()
                Assert.Equal(DialogResult.OK, frm.DialogResult)
            End Using

            ' With SQL Server as the back end, OK on the same name with no share is refused: the
            ' Access copy of "Finance" must stay as it was.
            ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer
            Using frm As New frmShareProfile(New ShareProfileInfo With {.DatabasePath = "NTFSSecurity", .MDBDatabasePath = objData.DbName("SavedShareProfile"), .OperationMode = ShareProfileInfo.Modes.Create})
                frm.Show()
                Find(Of TextBox)(frm, "txtProfileName").Text = "Finance"
                Find(Of Button)(frm, "cmdOK").PerformClick()
                Assert.NotEqual(DialogResult.OK, frm.DialogResult)
            End Using
        Finally
            ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess
            Directory.Delete(strShare, True)
        End Try

        Dim lstShares As New List(Of ShareDomainWrapper)
        Dim objProfile As New ShareProfile With {.AppPath = strData}
        Assert.True(objProfile.GetProfileDetails("Finance", lstShares))
        Assert.Equal({strUnc}, lstShares.Select(Function(s) s.SharePath).ToArray())
    End Sub

    <Fact>
    Public Sub BadUncPathIsRefused()
        Using frm As New frmShareProfile(New ShareProfileInfo())
            Assert.False(frm.IsValidUNCPath("\\srv"))
            Assert.False(frm.IsValidUNCPath("\\srv\\share"))
            Assert.True(frm.IsValidUNCPath("\\srv\share"))
        End Using
    End Sub

End Class
