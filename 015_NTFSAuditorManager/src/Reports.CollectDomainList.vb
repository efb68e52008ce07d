' Looks up the domain controller recorded for a domain in the servers table of the local list
' database and returns its host name through the ByRef forestName argument. Failures are logged
' rather than raised, and both ADO objects are closed afterwards.
Imports Microsoft.VisualBasic.Compatibility
Imports VB = Microsoft.VisualBasic
Imports System.Security.Principal
Imports System.Security.AccessControl
Imports System.Security.Cryptography
Imports Microsoft.VisualBasic
Imports System.IO
Imports System.Data.OleDb
Imports NTFSSecurityManagementSuiteCommon

Partial Public Class Reports


    Private Sub CollectDomainList(ByVal domainName As String, ByRef forestName As String)

       
        Dim adoConn, adoRs As Object
        Try
            adoConn = Nothing : adoRs = Nothing
            Dim path As String
            path = "NTFSSAMain.lst"

            ' If the connection cannot be opened, forestName keeps whatever value the caller
            ' passed in.
            If Not mGlob.OpenConnection(adoConn, mGlob.CurrentPath(path, True)) Then Exit Sub
            ' Doubles embedded apostrophes before quoting, so O'Hara becomes 'O''Hara' in the SQL
            ' text.
            domainName = "'" & Replace(domainName, "'", "''") & "'"
            If mGlob.OpenRecordSet(adoRs, "Select * from tblservers where [Domain Name]=" & domainName & "and [Server Type]='DC'", adoConn, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly, CursorLocationEnum.adUseServer) = False Then Exit Sub
            ' Reads the first matching row.
            forestName = adoRs("Host Name").Value

        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, "reports", "CollectDomainList")
        Finally
            ' ADO State 0 means closed, so only open objects are closed.
            If adoRs IsNot Nothing AndAlso adoRs.State <> 0 Then adoRs.Close()
            If adoConn IsNot Nothing AndAlso adoConn.State <> 0 Then adoConn.Close()
        End Try
        Exit Sub
    End Sub

End Class
