Imports NTFSSecurityManagementSuiteCommon

Namespace NTFSSuiteDomainScanner
''' <summary>
''' The computer browser's store of discovered computers (tblServers of Hosts.lst, or the SCPRCOMP
''' table of the SQL Server database).
''' </summary>
Public Class ScanDatabase
    Public Property AppPath As String = String.Empty
    Public Property ErrorLogFileName As String = String.Empty
    Public Property ProfileObject As ScanProfile

    ''' <summary>Empties the table (rows matching strCondition when one is given).</summary>
    Public Function DeleteRecords(ByVal strTableName As String, ByVal strDatabase As String, ByVal strCondition As String) As Boolean
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            Return mGlob.Zap(strTableName, strDatabase, strCondition)
        End If
        Return mGlob.ZapSQLTable(strTableName, strDatabase, strCondition)
    End Function
End Class
End Namespace
