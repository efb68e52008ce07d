Imports Xunit

''' <summary>004's Dataflow file collector (file permissions reports 212/223) as 015 starts it.</summary>
Public Class AuditorCollectorTests

    <Fact>
    Public Sub FileCollectorWalksUpToTheChosenLevelAndLogsTheFailedAclRead()
        Dim strRoot As String = IO.Path.Combine(IO.Path.GetTempPath(), "collector" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(IO.Path.Combine(strRoot, "a", "a1", "a2"))
        IO.Directory.CreateDirectory(IO.Path.Combine(strRoot, "b"))
        IO.File.WriteAllText(IO.Path.Combine(strRoot, "f1.txt"), "x")
        IO.File.WriteAllText(IO.Path.Combine(strRoot, "a", "f2.txt"), "x")
        IO.File.WriteAllText(IO.Path.Combine(strRoot, "a", "a1", "f3.txt"), "x")

        Dim objReports As New NTFSAuditorDataCom.BuiltinReports()
        Dim strLog As String = objReports.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log")
        If IO.File.Exists(strLog) Then IO.File.Delete(strLog)
        Dim lstVisited As New List(Of String)
        Dim rtbProcessing As New Windows.Forms.RichTextBox()
        AddHandler rtbProcessing.TextChanged, Sub() lstVisited.Add(rtbProcessing.Text)
        objReports.PermissionReportFolderProcessingTexboxORG = rtbProcessing

        ' One share (the arrays carry a trailing empty slot, as 015 builds them), sub-folders up
        ' to level 1. Run off this thread: the report's text boxes gave it a WinForms context
        ' with no message loop to resume on.
        Task.Run(Function() objReports.GetSharePermisisonsForFiles({strRoot, Nothing}, {True, Nothing}, {1, Nothing}, "tblMain", "tblPermissions", False, {"", Nothing}, {True, Nothing}, {False, Nothing}, {False, Nothing}, {False, Nothing})).Wait()

        Dim lstExpected As New List(Of String) From {strRoot, IO.Path.Combine(strRoot, "f1.txt"), IO.Path.Combine(strRoot, "a"), IO.Path.Combine(strRoot, "b"), IO.Path.Combine(strRoot, "a", "f2.txt"), IO.Path.Combine(strRoot, "a", "a1")}
        lstExpected.Sort()
        lstVisited.Sort()
        Assert.Equal(lstExpected, lstVisited)
        ' Each item's ACL read fails here (no NTFS ACLs): the item step logs it and goes on.
        Assert.Contains("GetFileObjectPermission", IO.File.ReadAllText(strLog))
        IO.Directory.Delete(strRoot, True)
    End Sub

End Class
