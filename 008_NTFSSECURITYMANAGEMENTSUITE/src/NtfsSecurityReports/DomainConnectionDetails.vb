Namespace NtfsSecurityReports
    ''' <summary>One stored domain connection (Settings\ConnectionDetails.xml, "Profile Details").</summary>
    Friend Class DomainConnectionDetails
        Public Property DomainName As String
        Public Property UserName As String
        Public Property AuthInfo As String
        Public Property IsCredentialSaved As Boolean
        Public Property DCNameInputOption As Integer
    End Class
End Namespace
