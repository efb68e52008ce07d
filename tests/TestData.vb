Imports System.IO
Imports NTFSSecurityManagementSuiteCommon

' What several test classes set up or read back.
Friend Module TestData

    ' The temporary data folder a test class works on, named by the configuration file the program
    ' reads (ProductConfiguration under CommonAppDataPath), with its Settings folder.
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

    ' The table names of an Access file, through ADOX.
    Friend Function TableNames(ByVal strDbFile As String) As List(Of String)
        Dim lstNames As New List(Of String)
        Dim objCatalog As Object = CreateObject("ADOX.Catalog")
        objCatalog.ActiveConnection = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strDbFile
        For Each objTable As Object In objCatalog.Tables
            lstNames.Add(objTable.Name)
        Next
        Return lstNames
    End Function

End Module
