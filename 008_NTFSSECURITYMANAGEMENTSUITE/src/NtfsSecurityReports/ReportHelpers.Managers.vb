Namespace NtfsSecurityReports
Partial Module ReportHelpers

    ''' <summary>
    ''' The auditor manager of a resource, named by the resource without its plural "s": "Domain"
    ''' gives the domain manager, "Report" the built-in reports, any other (Resource, Shares and
    ''' Resource) the shares-and-resources manager. The caller hands it GObj_DataHandler.
    ''' </summary>
    Public Function CreateObjectForARKManager(ByVal strManagerName As String) As Object
        Select Case strManagerName
            Case "Domain"
                Return New NTFSAuditorManager.Domain
            Case "Report"
                Return New NTFSAuditorManager.Reports
            Case Else
                Return New NTFSAuditorManager.Resource
        End Select
    End Function

End Module
End Namespace
