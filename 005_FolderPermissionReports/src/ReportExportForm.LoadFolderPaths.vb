' Reads every non-null Folder Path value from the tblFolders-SOXPermissions table into a list the
' caller supplies. The value of ADConnectionManager.BackEndDatabase picks the data access route.
' For MS Access it opens late-bound ADODB connection and recordset objects through the mGlob
' helpers. For SQL Server it uses the mGlob Ex helpers and a table name built from the configured
' tables name and the given prefix. Any exception is logged, and a recordset or connection that is
' still open is closed.
Imports System.ComponentModel
Imports System.Net.Mail
Imports System.IO
Imports Microsoft.Win32
Imports Pelvera.NTFSAuditor.Analyser
Imports Pelvera.NTFSSuite.DomainScanner
Imports ZalvaVik
Imports System.Collections.Generic
Imports Pelvera.ReportServices
Imports NTFSSecurityManagementSuiteCommon
Imports Pelvera.DirectoryServices
Imports Pelvera.NTFSAuditor.Analyser.Common
Partial Friend Class ReportExportForm
    Inherits Form

    ''' <summary>
    ''' Numbers the report categories, with 0 kept for an unknown category.
    ''' </summary>
    Private Enum ReportCategory
        BuiltinReportCategory_Unknown = 0
        BuiltinReportCategory_DOMAIN_USER_RESOURCE_REPORTS = 1
        BuiltinReportCategory_PERMISSIONS_REPORTS = 2
        SECURITY_VULNERABILITIES_PERMISSIONS_REPORTS = 3
    End Enum




    ''' <summary>
    ''' Paths are appended and the list is not cleared first, so any items already in the list stay
    ''' and duplicates can build up; strTableNamePrefix affects only the SQL Server branch.
    ''' </summary>
    Private Sub LoadFolderPaths(ByRef oFolderPathColl As List(Of String), ByRef sConnectionStr As String, ByVal strTableNamePrefix As String)


        Dim adoConn As Object = Nothing
        Dim adoRecSet As Object = Nothing
        Dim sSQL As String
        Dim name As String
        ' Takes the text after the last backslash, so "C:\Data\Audit.mdb" gives "Audit.mdb"; with
        ' no backslash LastIndexOf returns -1 and the whole string is kept.
        Dim strDBName As String = sConnectionStr.Substring((sConnectionStr.LastIndexOf("\") + 1))
        Dim ind As Integer = sConnectionStr.IndexOf("\")
        Dim val As String
        ' For the same string ind is 2 and val becomes "C:"; a backslash at position 0, or none at
        ' all, leaves val unassigned.
        If (ind > 0) Then
            val = sConnectionStr.Substring(0, ind)
        End If
        Dim ex As Exception
        Try

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                adoConn = CreateObject("ADODB.Connection")
                adoRecSet = CreateObject("ADODB.Recordset")

                Dim nRecCount As Long

                If (mGlob.OpenConnection(adoConn, sConnectionStr)) Then

                    sSQL = "Select * from [tblFolders-SOXPermissions]"

                    If (mGlob.OpenRecordSet(adoRecSet, "Select [Folder Path] from [tblFolders-SOXPermissions]", _
                      adoConn, _
                      mGlob.CursorTypeEnum.adOpenDynamic, _
                      mGlob.LockTypeEnum.adLockPessimistic, _
                      mGlob.CursorLocationEnum.adUseServer) = True) Then
                        If Not adoRecSet Is Nothing Then


                            ' State is late-bound and tested as a Boolean, so any nonzero (open)
                            ' state lets the loop run.
                            If (adoRecSet.State) Then

                                Do While Not adoRecSet.EOF

                                    name = String.Empty
                                    ' A null Folder Path cannot convert to String, so that row
                                    ' is skipped.
                                    If Not IsDBNull(adoRecSet("Folder Path").Value) Then
                                        name = adoRecSet("Folder Path").Value
                                        oFolderPathColl.Add(name)
                                    End If

                                    adoRecSet.MoveNext()
                                Loop

                            End If
                        End If
                    End If
                    ' The recordset is closed before the connection it was opened on.
                    mGlob.CloseRecordset(adoRecSet, True)
                End If
                mGlob.CloseConnection(adoConn)

            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                strDBName = ADConnectionManager.GetSQLDBName
                If mGlob.OpenDBConnectionEx(adoConn, strDBName) Then
                    ' The bracketed name joins the tables name, the prefix and the fixed table
                    ' name, so a tables name "A" with prefix "B_" queries
                    ' [AB_tblFolders-SOXPermissions].
                    If (mGlob.OpenRecordsetEx(adoConn, adoRecSet, "Select [Folder Path] from [" & ADConnectionManager.GetSQLTablesName & strTableNamePrefix & "tblFolders-SOXPermissions]")) Then
                        If Not adoRecSet Is Nothing Then
                            If (adoRecSet.State) Then

                                Do While Not adoRecSet.EOF
                                    name = String.Empty
                                    If Not IsDBNull(adoRecSet("Folder Path").Value) Then
                                        name = adoRecSet("Folder Path").Value
                                        oFolderPathColl.Add(name)
                                    End If
                                    adoRecSet.MoveNext()
                                Loop
                            End If
                        End If
                    End If
                    mGlob.CloseRecordsetEx(adoRecSet)
                End If

                mGlob.CloseDBConnectionEx(adoConn)

            End If
        Catch ex

            ' After logging, only objects that exist and report a nonzero state are closed, so an
            ' object that is already closed is not closed again.
            mGlob.WriteToLog(Err.Number, Err.Description, "Schedule", "GetEmailforExport")
            If Not adoRecSet Is Nothing AndAlso adoRecSet.State <> 0 Then adoRecSet.Close()
            If Not adoConn Is Nothing AndAlso adoConn.State <> 0 Then adoConn.Close()

        End Try


    End Sub

End Class
