Namespace NtfsSecurityReports
Partial Module ReportHelpers

    ''' <summary>
    ''' The favourite hosts (tblFavorites of the settings database: [Domain Name], [Host Name]) become
    ''' the computer scan profile "Favorites" the host pickers offer. Nothing is written when there
    ''' are no favourites or the back end is SQL Server (the favourites live in the local file).
    ''' </summary>
    Public Sub CreateScanProfileFromFavorites()
        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        Dim lstComputers As New List(Of String)
        Dim objProfile As NTFSSuiteDomainScanner.ScanProfile
        Try
            If ADConnectionManager.BackEndDatabase <> mGlob.backendDatabase.MSAccess Then Exit Sub
            GObj_DataHandler.GStr_Path = CurrentPath(, True)
            If Not System.IO.File.Exists(GObj_DataHandler.DbName("Favorites")) Then Exit Sub
            If Not OpenConnection(objConnection, GObj_DataHandler.DbName("Favorites")) Then Exit Sub
            If OpenRecordSet(objRecordset, "Select [Domain Name], [Host Name] From [tblFavorites]", objConnection) Then
                Do While Not objRecordset.EOF
                    lstComputers.Add(objRecordset("Domain Name").Value & "\" & objRecordset("Host Name").Value)
                    objRecordset.MoveNext()
                Loop
                CloseRecordset(objRecordset)
            End If
            CloseConnection(objConnection)
            If lstComputers.Count = 0 Then Exit Sub
            objProfile = New NTFSSuiteDomainScanner.ScanProfile
            If objProfile.Initialize(CurrentPath(, True), CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"), mGlob.VersionNumber) Then
                objProfile.SaveProfile("Favorites", lstComputers)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "ReportHelpers", "CreateScanProfileFromFavorites")
        End Try
    End Sub

End Module
End Namespace
