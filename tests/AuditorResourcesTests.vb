Imports System.IO
Imports Xunit
Imports NTFSSecurityManagementSuiteCommon

''' <summary>015's folder permission report creates the report component NTFSSecAuditorRPT.Resources and collects.</summary>
Public Class AuditorResourcesTests

    ''' <summary>Runs 015's Collect of strReportID on a folder made for the test and returns the error log.</summary>
    Private Function CollectReport(ByVal strReportID As String) As String
        Dim strDataFolder As String = TestData.NewSuiteDataFolder("resources")
        ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess
        Dim objData As New NTFSAuditorManager.DataHandler()
        objData.GStr_Path = strDataFolder & Path.DirectorySeparatorChar
        objData.GGrid = New Windows.Forms.DataGridView()
        objData.CheckDb("Reports")
        objData.GStr_Resource = "Reports"
        objData.GStr_Tab = "Reports-" & strReportID
        Dim objReports As New NTFSAuditorManager.Reports()
        objReports.GObj_DataHandler = objData
        Dim strFolder As String = Path.Combine(strDataFolder, "data")
        Directory.CreateDirectory(Path.Combine(strFolder, "hr"))

        objReports.Collect(strReportID, 0, True, , , , New Object() {strFolder, ""})

        Return File.ReadAllText(mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"))
    End Function

    <Fact>
    Public Sub FolderReportCreatesTheResourcesComponentAndCollects()
        Dim strLog As String = CollectReport("Report212")
        Assert.DoesNotContain("ActiveX", strLog)
        Assert.Contains("GetFileObjectPermission", strLog)
    End Sub

    ''' <summary>211 reads the ACL of the shared folder (GetFolderObjectPermissions, which fails on Mono and is logged).</summary>
    <Fact>
    Public Sub FolderPermissionReportReadsTheAclOfTheSharedFolder()
        Assert.Contains("GetFolderObjectPermissions", CollectReport("Report211"))
    End Sub

    ''' <summary>The DAC report's SDDL parser reads an access rule on its first call.</summary>
    <Fact>
    Public Sub SddlParserReadsTheAccessRuleOnItsFirstCall()
        Dim tParser As Type = GetType(NTFSAuditorDataCom.BuiltinReports).GetNestedType("SddlParser", Reflection.BindingFlags.NonPublic)
        Dim objParser As Object = Activator.CreateInstance(tParser, True)

        Dim lstParsed As List(Of String) = CType(tParser.GetMethod("DACParse").Invoke(objParser, New Object() {"O:BAG:SYD:(A;;FA;;;SY)"}), List(Of String))

        Assert.Equal("Type: Access Allowed#Permissions: File All Access (Full Control)#Trustee:Local System#", Assert.Single(lstParsed))
    End Sub

    ''' <summary>A report collector of 004 logging into a data folder of the test's own; strLog gets the log's path.</summary>
    Private Shared Function NewCollector(ByRef strLog As String) As NTFSAuditorDataCom.BuiltinReports
        Dim objReports As New NTFSAuditorDataCom.BuiltinReports()
        objReports.ErrorLogFileName = Path.Combine(TestData.NewSuiteDataFolder("resources"), "PelveraNTFSSecurityManagementSuiteErrorLog.Log")
        strLog = objReports.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log")
        Return objReports
    End Function

    ''' <summary>libc's mkdir, which takes the folder's name as it is.</summary>
    <Runtime.InteropServices.DllImport("libc", SetLastError:=True)>
    Private Shared Function mkdir(ByVal strPath As String, ByVal intMode As Integer) As Integer
    End Function

    ''' <summary>
    ''' The leaf-folder walk of the vulnerability reports lists every leaf folder of a share when one
    ''' sub-folder among them cannot be listed (here a name holding a backslash, which the path
    ''' mapping reads as two folders): that one is logged and its siblings are still listed.
    ''' </summary>
    <Fact>
    Public Sub LeafFolderWalkListsTheSiblingsOfAFolderThatCannotBeListed()
        Dim strLog As String = Nothing
        Dim objReports As NTFSAuditorDataCom.BuiltinReports = NewCollector(strLog)
        Dim strRoot As String = Path.Combine(Path.GetTempPath(), "leaves" & Guid.NewGuid().ToString("N"))
        Dim lstExpected As New List(Of String)
        For Each strName As String In {"a", "d", "g", "m", "q", "z"}
            lstExpected.Add(Path.Combine(strRoot, strName))
            Directory.CreateDirectory(lstExpected.Last())
        Next
        ' Made past the path mapping, which would make two folders of it.
        Assert.Equal(0, mkdir(Path.Combine(strRoot, "b\c"), &O755))
        Dim lstFolders As New List(Of String)

        GetType(NTFSAuditorDataCom.BuiltinReports).GetMethod("ProcessSVFolderLeafNLevels", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(objReports, New Object() {strRoot, lstFolders})

        lstFolders.Sort()
        Assert.Equal(lstExpected, lstFolders.Where(Function(f) Not f.Contains("\")).ToList())
    End Sub

    ''' <summary>
    ''' Effective folder permissions of two shares, the first with its sub-folders and the second
    ''' without: each folder walked reads its ACL (refused here, one log entry a folder), so the
    ''' first share, its sub-folder and the second share give three entries, not the second's
    ''' sub-folder too.
    ''' </summary>
    <Fact>
    Public Sub EffectiveFolderReportWalksSubFoldersOnlyOfTheShareThatAsksForThem()
        Dim strLog As String = Nothing
        Dim objReports As NTFSAuditorDataCom.BuiltinReports = NewCollector(strLog)
        Dim strRoot As String = Path.Combine(Path.GetTempPath(), "shares" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(strRoot, "one", "sub"))
        Directory.CreateDirectory(Path.Combine(strRoot, "two", "sub"))

        ' Run off this thread, as the collector tests do: its awaits need no message loop.
        Task.Run(Function() objReports.GetShareFolderPermissions({Path.Combine(strRoot, "one"), Path.Combine(strRoot, "two"), Nothing}, {True, False, Nothing}, {False, False, Nothing}, "[tblFolders-Users-EffectivePermissions]", "[tblFolders-Users-EffectivePermissionsSecurity]", False, {"", "", Nothing})).Wait()

        Assert.Equal(3, File.ReadAllLines(strLog).Count(Function(l) l.Contains("GetFolderObjectEffectivePermission ")))
        Directory.Delete(strRoot, True)
    End Sub

End Class
