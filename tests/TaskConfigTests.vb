Imports System.IO
Imports NTFSSecurityManagementSuiteCommon
Imports Xunit

' 003: the task configuration's command line written to the settings the suite starts from.
Public Class TaskConfigTests

    Private ReadOnly mDataFolder As String

    Public Sub New()
        mDataFolder = NewSuiteDataFolder("TaskConfigTests")
    End Sub

    <Fact>
    Public Sub SQLServerSwitches_AreWrittenToTheDatabaseSettings()
        Dim objSettings As New NTFSSATaskConfig.SQLSettings("/FP tasks.xml /D SQL /SRV 127.0.0.1 /U sa /P secret /SQLAM False")
        Try
            Assert.True(objSettings.SetInputsInConfigFile())

            Assert.True(Utilities.IsDataBaseSettingsAvailable())
            Assert.Equal(CInt(mGlob.backendDatabase.SQLServer), ADConnectionManager.BackEndDatabase)
            Assert.Equal("127.0.0.1", ADConnectionManager.SQLServerName)
            Assert.Equal(CInt(mGlob.AuthenticationMode.SQLAuthentication), ADConnectionManager.CurrentAuthMode)
            Assert.Equal("secret", ADConnectionManager.SQLServerUserPassword)
        Finally
            ' The back end is process-wide: the other tests work on the local file.
            ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess
        End Try
    End Sub

    <Fact>
    Public Sub SQLServerUserAndPasswordWithASlash_AreWrittenWhole()
        Dim objSettings As New NTFSSATaskConfig.SQLSettings("/FP tasks.xml /D SQL /SRV 127.0.0.1 /U CORP/sa /P se/cret /SQLAM False")
        Try
            Assert.True(objSettings.SetInputsInConfigFile())

            Assert.True(Utilities.IsDataBaseSettingsAvailable())
            Assert.Equal("CORP/sa", ADConnectionManager.SQLServerUserName)
            Assert.Equal("se/cret", ADConnectionManager.SQLServerUserPassword)
        Finally
            ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess
        End Try
    End Sub

    <Fact>
    Public Sub SQLServerWithWindowsAuthentication_NeedsNoUserOrPassword()
        Dim objSettings As New NTFSSATaskConfig.SQLSettings("/FP tasks.xml /D SQL /SRV 127.0.0.1 /SQLAM True")
        Try
            Assert.True(objSettings.SetInputsInConfigFile())

            Assert.True(Utilities.IsDataBaseSettingsAvailable())
            Assert.Equal(CInt(mGlob.AuthenticationMode.WindowsAuthentication), ADConnectionManager.CurrentAuthMode)
        Finally
            ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess
        End Try
    End Sub

    <Fact>
    Public Sub SQLServerWithoutPassword_IsRefused()
        Dim objSettings As New NTFSSATaskConfig.SQLSettings("/D SQL /SRV 127.0.0.1 /U sa")
        Assert.False(objSettings.SetInputsInConfigFile())
        Assert.False(File.Exists(Path.Combine(mDataFolder, "Settings", "SQLServerDetails.xml")))
    End Sub

    <Fact>
    Public Sub TaskCreation_WritesTheConfiguredTaskToTheLocalDatabase()
        Dim strConfigFile As String = Path.Combine(mDataFolder, "Tasks.xml")
        File.WriteAllText(strConfigFile, "<TaskInputs><TaskItemInput><ReportInputs><TaskName>Weekly</TaskName><ReportID>Report211</ReportID><FolderPath>\\SRV01\Share</FolderPath><ExportFormat>CSV</ExportFormat></ReportInputs></TaskItemInput></TaskInputs>")
        Dim objTaskConfig As New NTFSSATaskConfig.TaskConfigurationInputs
        objTaskConfig.StartTaskCreation(strConfigFile)

        Dim dsTasks As New System.Data.DataSet
        dsTasks.ReadXml(Path.Combine(mDataFolder, "Schedules.XML"))
        Assert.Equal("Weekly", dsTasks.Tables(0).Rows(0)("TaskName"))
        Dim objConn As Object = Nothing
        Dim objRs As Object = Nothing
        Assert.True(mGlob.OpenConnection(objConn, mGlob.CurrentPath("NTFSSAInfo.src", True)))
        Assert.True(mGlob.OpenRecordSet(objRs, "SELECT [Folder Path] FROM tblSharedFoldersList WHERE [TaskName]='Weekly'", objConn, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly, mGlob.CursorLocationEnum.adUseClient))
        Assert.Equal("\\SRV01\Share", CStr(objRs.Fields("Folder Path").Value))
        objRs.Close()
        objConn.Close()
    End Sub
End Class
