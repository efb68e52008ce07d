Imports System.DirectoryServices

Namespace Global.NTFSSecurityManagementSuiteCommon

    ''' <summary>
    ''' Reads whether a directory account is disabled or expired, for the report's account type
    ''' text ("User (Disabled)", "User (Expired, Disabled)", "User (Active)"). The account is given
    ''' as an ADs path (LDAP://... or WinNT://...) or as a SID string.
    ''' </summary>
    Public Class AccountObjectStatus
        Private Const ADS_UF_ACCOUNTDISABLE As Integer = &H2
        Private mstrAccountPath As String
        Private mstrUserName As String
        Private mstrPassword As String
        Private mblnLocalAccount As Boolean
        Private mstrServerName As String

        Public Sub New(ByVal strAccountPath As String, ByVal strUserName As String, ByVal strPassword As String, ByVal blnLocalAccount As Boolean, Optional ByVal strDomainName As String = Nothing, Optional ByVal strServerName As String = Nothing)
            mstrAccountPath = strAccountPath
            mstrUserName = strUserName
            mstrPassword = strPassword
            mblnLocalAccount = blnLocalAccount
            mstrServerName = IIf(String.IsNullOrEmpty(strServerName), strDomainName, strServerName)
        End Sub

        ''' <summary>
        ''' "Expired", "Disabled", "Expired, Disabled", or "" for an active account;
        ''' "Undetermined" when the account cannot be read. intAccountControl gets the account's
        ''' userAccountControl flags.
        ''' </summary>
        Public Function GetAccountStatus(Optional ByVal blnRefresh As Boolean = False, Optional ByRef intAccountControl As Integer = 0) As String
            Dim strPath As String = mstrAccountPath
            Dim lstStatus As New List(Of String)
            Try
                If strPath.StartsWith("S-1-", StringComparison.OrdinalIgnoreCase) Then
                    strPath = "LDAP://" & IIf(String.IsNullOrEmpty(mstrServerName), "", mstrServerName & "/") & "<SID=" & strPath & ">"
                End If
                Using objEntry As DirectoryEntry = IIf(String.IsNullOrEmpty(mstrUserName), New DirectoryEntry(strPath), New DirectoryEntry(strPath, mstrUserName, mstrPassword))
                    If blnRefresh Then objEntry.RefreshCache()
                    If mblnLocalAccount OrElse strPath.StartsWith("WinNT://", StringComparison.OrdinalIgnoreCase) Then
                        intAccountControl = CInt(objEntry.Properties("UserFlags").Value)
                        If (intAccountControl And ADS_UF_ACCOUNTDISABLE) <> 0 Then lstStatus.Add("Disabled")
                    Else
                        Using objSearcher As New DirectorySearcher(objEntry, "(objectClass=*)", New String() {"userAccountControl", "accountExpires"}, SearchScope.Base)
                            Dim objResult As SearchResult = objSearcher.FindOne()
                            If objResult.Properties("userAccountControl").Count > 0 Then intAccountControl = CInt(objResult.Properties("userAccountControl")(0))
                            If objResult.Properties("accountExpires").Count > 0 Then
                                Dim lngExpires As Long = CLng(objResult.Properties("accountExpires")(0))
                                If lngExpires > 0 AndAlso lngExpires < Long.MaxValue AndAlso DateTime.FromFileTimeUtc(lngExpires) < DateTime.UtcNow Then lstStatus.Add("Expired")
                            End If
                            If (intAccountControl And ADS_UF_ACCOUNTDISABLE) <> 0 Then lstStatus.Add("Disabled")
                        End Using
                    End If
                End Using
            Catch ex As Exception
                Return "Undetermined"
            End Try
            Return String.Join(", ", lstStatus)
        End Function
    End Class

End Namespace
