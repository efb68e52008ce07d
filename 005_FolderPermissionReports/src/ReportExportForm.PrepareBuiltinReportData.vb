Imports NTFSSecurityManagementSuiteCommon
Partial Friend Class ReportExportForm
    Inherits System.Windows.Forms.Form

#Region "Builtin Report Data"
    Private Sub PrepareBuiltinReportData(ByRef databasePath As String, ByVal scanType As String, ByRef reportType As Short, ByRef profileName As String, ByRef computerListOptions As mVariables.ScanProfileTypeEnum)
        On Error GoTo CatchErr
        Dim saved As Boolean
        Dim index As Integer
        Dim workText As String
        Dim workObject As Object
        Dim listObject As Object
        Dim domainList As Object = Nothing
        Dim domainDetails As Object = Nothing
        workObject = Nothing
        listObject = Nothing
        workText = String.Empty
        If GetDomainListForScanProfile(profileName, domainList, domainDetails, scanType) Then
            If Not IsNothing(domainList) Then
                For index = 0 To UBound(domainList, 1)
                    saved = True
                    If Not RecordExists("SELECT [Profile Name] FROM [" & ADConnectionManager.GetSQLTablesName() & _dataHandler.Gstr_TableTimeStamp & "tblProfileComputerList] WHERE [Profile Name] = " & Quotes(profileName) & " AND [Domain Name] = " & Quotes(domainList(index)), databasePath) Then
                        saved = SaveComputerListForScanProfile(databasePath, profileName, computerListOptions, domainList(index), _dataHandler.Gstr_TableTimeStamp)
                    End If
                Next
            End If
        End If
HandleError:
        If Not IsNothing(domainList) Then
            domainList = Nothing
        End If
        If Not IsNothing(listObject) Then
            listObject = Nothing
        End If
        Exit Sub
CatchErr:
        WriteToLogFile(mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), Err.Number, Err.Description, "Schedule", "PrepareBuiltinReportData", Nothing)
        Resume HandleError
    End Sub
#End Region

End Class
