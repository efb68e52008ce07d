Imports System.IO
Imports Xunit
Imports NTFSSecurityManagementSuiteCommon

''' <summary>015's folder permission report creates the report component NTFSSecAuditorRPT.Resources and collects.</summary>
Public Class AuditorResourcesTests

    <Fact>
    Public Sub FolderReportCreatesTheResourcesComponentAndCollects()
        Dim strDataFolder As String = TestData.NewSuiteDataFolder("resources")
        ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess
        Dim objData As New NTFSAuditorManager.DataHandler()
        objData.GStr_Path = strDataFolder & Path.DirectorySeparatorChar
        objData.GGrid = New Windows.Forms.DataGridView()
        objData.CheckDb("Reports")
        objData.GStr_Resource = "Reports"
        objData.GStr_Tab = "Reports-Report212"
        Dim objReports As New NTFSAuditorManager.Reports()
        objReports.GObj_DataHandler = objData
        Dim strFolder As String = Path.Combine(strDataFolder, "data")
        Directory.CreateDirectory(Path.Combine(strFolder, "hr"))

        objReports.Collect("Report212", 0, True, , , , New Object() {strFolder, ""})

        Dim strLog As String = File.ReadAllText(mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"))
        Assert.DoesNotContain("ActiveX", strLog)
        Assert.Contains("GetFileObjectPermission", strLog)
    End Sub

End Class
