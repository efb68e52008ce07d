Imports System.IO
Imports NTFSSecurityManagementSuiteCommon

' The temporary data folder a test class works on, named by the configuration file the program
' reads (ProductConfiguration under CommonAppDataPath), with its Settings folder.
Friend Module DataFolder

    Friend Function NewSuiteDataFolder(ByVal strPrefix As String) As String
        Dim strRoot As String = Path.Combine(Path.GetTempPath(), strPrefix & "-" & Guid.NewGuid().ToString("N"))
        Dim strDataFolder As String = Path.Combine(strRoot, "Pelvera NTFS Security Management Suite")
        Directory.CreateDirectory(Path.Combine(strDataFolder, "Settings"))
        mGlob.CommonAppDataPath = strRoot
        mGlob.CommonApplicationPath = Nothing
        ProductConfiguration.ConfigurationManager.ProductConfig.CommonAppPath = strDataFolder
        ProductConfiguration.ConfigurationManager.Serialize()
        Return strDataFolder
    End Function

End Module
