Imports System.IO
Imports System.Windows.Forms
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteTaskCleaner.Wizards
Imports Xunit

' 009: the uninstall wizard's options applied to a data folder made for the test.
Public Class CleanupTests

    Private ReadOnly mDataFolder As String

    Public Sub New()
        Dim strRoot As String = Path.Combine(Path.GetTempPath(), "CleanupTests-" & Guid.NewGuid().ToString("N"))
        mDataFolder = Path.Combine(strRoot, "Pelvera NTFS Security Management Suite")
        mGlob.CommonAppDataPath = strRoot
        mGlob.CommonApplicationPath = Nothing
        ProductConfiguration.ConfigurationManager.ProductConfig.CommonAppPath = mDataFolder
        ProductConfiguration.ConfigurationManager.Serialize()
        Directory.CreateDirectory(Path.Combine(mDataFolder, "Settings"))
        Directory.CreateDirectory(Path.Combine(mDataFolder, "Export", "Task1"))
        File.WriteAllText(Path.Combine(mDataFolder, "Export", "Task1", "report.csv"), "a,b")
        File.WriteAllText(Path.Combine(mDataFolder, "NTFSSAMain.lst"), "db")
        File.WriteAllText(Path.Combine(mDataFolder, "PelveraNTFSSecurityManagementSuiteErrorLog.Log"), "log")
        ProfileManagment.AddProfile("sa", "secret")
        mGlob.CheckandCreateTaskSettings(mGlob.CurrentPath("Schedules.XML", True), "Task1", "MDB", False)
        Pelvera.Windows.Application.Logging.ErrorLog.CreateErrorLogWriter(Pelvera.Windows.Application.Logging.LogFileType.CentralizedLog).ErrorLogPath = mDataFolder
    End Sub

    Private Sub RunWizard(ByVal strOption As String, ByVal blnDeleteDatabase As Boolean)
        Using objWizard As New CleanupUninstallWizard
            objWizard.Show()
            CType(objWizard.Controls.Find(strOption, True)(0), RadioButton).Checked = True
            CType(objWizard.Controls.Find("CleanEntireDatabaseOption", True)(0), CheckBox).Checked = blnDeleteDatabase
            objWizard.FinishButton.PerformClick()
        End Using
    End Sub

    <Fact>
    Public Sub CleanupWithDatabase_RemovesFilesAndDatabaseButKeepsStoredProfiles()
        RunWizard("CleanupWorkerFilesOption", True)
        Assert.Equal({Path.Combine(mDataFolder, "Settings", mGlob.PROFILE_SETTINGS)}, Directory.GetFiles(mDataFolder, "*", SearchOption.AllDirectories))
        Assert.False(Directory.Exists(Path.Combine(mDataFolder, "Export")))
        Assert.True(Global.My.MyProject.Application._uninstallRequested)
    End Sub

    <Fact>
    Public Sub CleanupWithoutDatabase_KeepsTheDatabaseFiles()
        RunWizard("CleanupWorkerFilesOption", False)
        Assert.True(File.Exists(Path.Combine(mDataFolder, "NTFSSAMain.lst")))
        Assert.False(File.Exists(Path.Combine(mDataFolder, "Schedules.XML")))
    End Sub

    <Fact>
    Public Sub UninstallOnly_LeavesTheDataFolderAsItWas()
        Dim intFiles As Integer = Directory.GetFiles(mDataFolder, "*", SearchOption.AllDirectories).Length
        RunWizard("UninstallNTFSAuditorOption", True)
        Assert.Equal(intFiles, Directory.GetFiles(mDataFolder, "*", SearchOption.AllDirectories).Length)
        Assert.True(Global.My.MyProject.Application._uninstallRequested)
    End Sub
End Class
