' Saves share details and share permission entries for one server and share into a reports
' database, using either an Access file or SQL Server depending on the configured back end. Each
' save routine first clears the rows stored for that server and share, then opens an empty
' recordset on the target table and appends one row per entry of a class-level list. The share
' list feeds tblShare and the security list feeds tblShareSecurity, so each list must be filled
' before its routine is called. On SQL Server the table name depends on the interactive flag:
' either a timestamped name or a BR-prefixed one.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Security.AccessControl
Imports VB = Microsoft.VisualBasic
Imports NTFSSecurityManagementSuiteCommon

Partial Public Class Reports
#Region "Declarations"

    ''' <summary>
    ''' Share entries written by saveAllSharesIntoDB, one tblShare row each. An empty list writes no
    ''' rows; if the list is Nothing, the For Each throws and the error is only logged.
    ''' </summary>
    Private m_ShareList As List(Of ACE_ShareInformation)
    ''' <summary>
    ''' Permission entries written by saveAllSharesSecurityIntoDB, one tblShareSecurity row each,
    ''' with the same empty and Nothing behaviour as m_ShareList.
    ''' </summary>
    Private m_SecurityShareList As List(Of ACE_ShareInformation)
#End Region
#Region "A element class declarations"
    ''' <summary>
    ''' Replaces the stored tblShare rows for the given ServerName and ShareName with the contents
    ''' of m_ShareList. Failures in either branch are logged and not rethrown, so the caller gets no
    ''' failure signal.
    ''' </summary>
    Private Sub saveAllSharesIntoDB(ByVal ServerName As String, ByVal ShareName As String)
        Try
            Dim accessAllSharesdb As Object
            Dim accessAllSharestable As Object
            Dim strDBName As String
            Dim objAllSharesRecord As ACE_ShareInformation

            Dim tmp_sql As String

            Dim TMPLOGSharesObjItem As ACE_ShareInformation

            ' Both handles start as Nothing so the Finally block can pass them to the close
            ' helpers even when an error occurs before they are created.
            accessAllSharesdb = Nothing

            accessAllSharestable = Nothing

            Try
                If ADConnectionManager.BackEndDatabase = backendDatabase.MSAccess Then 'for ms access DB Connectivity
                    strDBName = objDataHandler.DbName("Reports")

                    ' The filter targets only this server and share, so a repeated save replaces
                    ' that pair's rows instead of adding duplicates, and other shares' rows stay
                    ' untouched.
                    Zap("tblShare", strDBName, "[ServerName] = " & Quotes(ServerName) & "AND [ShareName] = " & Quotes(ShareName))

                    accessAllSharesdb = CreateObject("ADODB.Connection")

                    ' Rows are written only when OpenConnection returns True; otherwise this
                    ' branch ends without inserting anything, after the earlier delete has already
                    ' run.
                    If OpenConnection(accessAllSharesdb, strDBName) Then

                        ' The recordset below is opened with a WHERE 1=2 query, which returns the
                        ' table's columns but no rows. AddNew can then append records without
                        ' loading existing data, and a forward-only optimistic cursor is enough
                        ' for append-only use.
                        accessAllSharestable = CreateObject("ADODB.Recordset")

                        'We have now a new DB and tables. Ready to add values

                        'Open table.
                        If OpenRecordSet(accessAllSharestable, "Select * from [" & "tblShare" & "] where 1=2", accessAllSharesdb, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockOptimistic, CursorLocationEnum.adUseServer) Then

                            'Add and commit each selected item.
                            For Each TMPLOGSharesObjItem In m_ShareList
                                ' AddNew starts a record that the Update at the end of the loop
                                ' body writes, so each item is committed on its own.
                                accessAllSharestable.AddNew()

                                If IsNothing(ServerName) Then
                                    ServerName = ""
                                End If

                                ' DomainName is always stored as a single space rather than left
                                ' empty.
                                accessAllSharestable("DomainName").Value = " "
                                accessAllSharestable("ServerName").Value = TMPLOGSharesObjItem.ServerName
                                ' ServerName is taken from each list item, but ShareName is the
                                ' method argument for every row, so all rows carry the share being
                                ' saved.
                                accessAllSharestable("ShareName").Value = ShareName
                                accessAllSharestable("ShareType").Value = TMPLOGSharesObjItem.ShareType
                                accessAllSharestable("Comment").Value = TMPLOGSharesObjItem.Comments
                                accessAllSharestable("Path").Value = TMPLOGSharesObjItem.ShareLocalPath

                                ' A Maximumusers value of -1 is stored as the text Unlimited; any
                                ' other value, for example 25, is stored as that number.
                                If TMPLOGSharesObjItem.Maximumusers = -1 Then
                                    accessAllSharestable("MaximumUses").Value = "Unlimited"
                                Else
                                    accessAllSharestable("MaximumUses").Value = TMPLOGSharesObjItem.Maximumusers
                                End If
                                accessAllSharestable.Update()

                            Next
                            CloseRecordset(accessAllSharestable, True)
                        End If

                        CloseConnection(accessAllSharesdb)
                    End If
                ElseIf ADConnectionManager.BackEndDatabase = backendDatabase.SQLServer Then
                    ' The SQL Server branch performs the same delete-then-append sequence, but
                    ' uses the mGlob Ex helpers for the connection and recordset.
                    strDBName = ADConnectionManager.GetSQLDBName()


                    ' When GStr_Interactive is "N", the table name is the GetSQLTablesName prefix,
                    ' then Gstr_TableTimeStamp, then tblShare; any other value uses the prefix
                    ' plus BRtblShare. The same choice is made again for the select below, so the
                    ' delete and the inserts act on the same table.
                    If objDataHandler.GStr_Interactive = "N" Then
                        ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblShare" & "]", ADConnectionManager.GetSQLDBName(), "[ServerName] = " & Quotes(ServerName) & "AND [ShareName] = " & Quotes(ShareName))
                    Else
                        ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName() & "BRtblShare" & "]", ADConnectionManager.GetSQLDBName(), "[ServerName] = " & Quotes(ServerName) & "AND [ShareName] = " & Quotes(ShareName))
                    End If

                    mGlob.OpenDBConnectionEx(accessAllSharesdb, strDBName)
                    If objDataHandler.GStr_Interactive = "N" Then
                        tmp_sql = "Select * from [" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblShare" & "] where 1=2"
                    Else
                        tmp_sql = "Select * from [" & ADConnectionManager.GetSQLTablesName() & "BRtblShare" & "] where 1=2"
                    End If

                    ' As in the Access branch, the WHERE 1=2 query yields an empty recordset that
                    ' is used only for appending rows.
                    mGlob.OpenRecordsetEx(accessAllSharesdb, accessAllSharestable, tmp_sql)

                    'Add and commit each selected item.

                    For Each objAllSharesRecord In m_ShareList
                        accessAllSharestable.AddNew()

                        If IsNothing(ServerName) Then
                            ServerName = ""
                        End If


                        accessAllSharestable("DomainName").Value = " "
                        accessAllSharestable("ServerName").Value = objAllSharesRecord.ServerName
                        accessAllSharestable("ShareName").Value = ShareName
                        accessAllSharestable("ShareType").Value = objAllSharesRecord.ShareType
                        accessAllSharestable("Comment").Value = objAllSharesRecord.Comments
                        accessAllSharestable("Path").Value = objAllSharesRecord.ShareLocalPath

                        ' The mapping is the same as in the Access branch: -1 becomes Unlimited
                        ' and any other count is stored unchanged.
                        If objAllSharesRecord.Maximumusers = -1 Then
                            accessAllSharestable("MaximumUses").Value = "Unlimited"
                        Else
                            accessAllSharestable("MaximumUses").Value = objAllSharesRecord.Maximumusers
                        End If
                        accessAllSharestable.Update()
                    Next

                    mGlob.CloseRecordsetEx(accessAllSharestable)
                    mGlob.CloseDBConnectionEx(accessAllSharesdb)
                End If

            Catch ex As Exception
                ' An error stops the remaining inserts. Rows already passed to Update stay saved,
                ' because this method uses no transaction.
                mGlob.WriteToLog(Err.Number, ex.Message, "NTFSSecurityManagementSuite-Auditor-modglob", "SaveAllSharesIntoDB")
            Finally
                ' Finally runs on both success and failure, so the handles are closed here even if
                ' an insert throws partway through.
                Dim lclose As Boolean = True
                CloseRecordset(accessAllSharestable, lclose)
                CloseConnection(accessAllSharesdb)
            End Try
        Catch ex As Exception
            ' Catches anything raised outside the inner block and only logs it.
            mGlob.WriteToLog(Err.Number, ex.Message, "NTFSSecurityManagementSuite-Auditor-modglob", "SaveAllAccountsIntoDB")
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the stored tblShareSecurity rows for the given ServerName and ShareName with the
    ''' entries of m_SecurityShareList. It follows the same back-end choice, delete filter and
    ''' empty-recordset append as saveAllSharesIntoDB, but it writes user, allow/deny and permission
    ''' columns instead of share properties.
    ''' </summary>
    Private Sub saveAllSharesSecurityIntoDB(ByVal ServerName As String, ByVal ShareName As String)
        Try
            Dim accessAllSharesSecuritydb As Object
            Dim accessAllSharesSecuritytable As Object
            Dim strDBName As String
            Dim objAllSharesSecurityRecord As ACE_ShareInformation

            Dim tmp_sql As String

            Dim TMPLOGSharesSecurityObjItem As ACE_ShareInformation

            accessAllSharesSecuritydb = Nothing

            accessAllSharesSecuritytable = Nothing

            Try
                'For access backend
                If ADConnectionManager.BackEndDatabase = backendDatabase.MSAccess Then 'for ms access DB Connectivity
                    strDBName = objDataHandler.DbName("Reports")
                    ' In this table the share is matched on SecShareName rather than ShareName, so
                    ' the filter and the inserted rows both use that column.
                    Zap("tblShareSecurity", strDBName, "[ServerName] = " & Quotes(ServerName) & "AND [SecShareName] = " & Quotes(ShareName))

                    accessAllSharesSecuritydb = CreateObject("ADODB.Connection")

                    ' As with shares, nothing is inserted unless the connection opens, even though
                    ' the delete has already run.
                    If OpenConnection(accessAllSharesSecuritydb, strDBName) Then

                        accessAllSharesSecuritytable = CreateObject("ADODB.Recordset")

                        'We have now a new DB and tables. Ready to add values

                        'Open table.
                        If OpenRecordSet(accessAllSharesSecuritytable, "Select * from [" & "tblShareSecurity" & "] where 1=2", accessAllSharesSecuritydb, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockOptimistic, CursorLocationEnum.adUseServer) Then

                            'Add and commit each selected item.
                            For Each TMPLOGSharesSecurityObjItem In m_SecurityShareList
                                accessAllSharesSecuritytable.AddNew()

                                If IsNothing(ServerName) Then
                                    ServerName = ""
                                End If

                                accessAllSharesSecuritytable("DomainName").Value = " "

                                accessAllSharesSecuritytable("ServerName").Value = TMPLOGSharesSecurityObjItem.ServerName
                                ' Every row is stamped with the ShareName argument, while
                                ' ServerName comes from each entry.
                                accessAllSharesSecuritytable("SecShareName").Value = ShareName
                                accessAllSharesSecuritytable("UserName").Value = TMPLOGSharesSecurityObjItem.UserName
                                ' AllowORDeny goes into the column named with a space, "Access
                                ' Type", and Permission goes into Security; the field names must
                                ' match the table exactly.
                                accessAllSharesSecuritytable("Access Type").Value = TMPLOGSharesSecurityObjItem.AllowORDeny
                                accessAllSharesSecuritytable("Security").Value = TMPLOGSharesSecurityObjItem.Permission
                                accessAllSharesSecuritytable.Update()
                            Next

                            CloseRecordset(accessAllSharesSecuritytable, True)
                        End If

                        CloseConnection(accessAllSharesSecuritydb)
                    End If

                    'For SQL backend
                ElseIf ADConnectionManager.BackEndDatabase = backendDatabase.SQLServer Then
                    strDBName = ADConnectionManager.GetSQLDBName()

                    ' Delete the records from the table with name tblShareSecurity.
                    If objDataHandler.GStr_Interactive = "N" Then
                        ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblShareSecurity" & "]", ADConnectionManager.GetSQLDBName(), "[ServerName] = " & Quotes(ServerName) & "AND [SecShareName] = " & Quotes(ShareName))
                    Else
                        ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName() & "BRtblShareSecurity" & "]", ADConnectionManager.GetSQLDBName(), "[ServerName] = " & Quotes(ServerName) & "AND [SecShareName] = " & Quotes(ShareName))
                    End If

                    mGlob.OpenDBConnectionEx(accessAllSharesSecuritydb, strDBName)
                    ' This repeats the interactive-flag choice made for the delete, so the inserts
                    ' target the same timestamped or BR-prefixed table.
                    If objDataHandler.GStr_Interactive = "N" Then
                        tmp_sql = "Select * from [" & ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblShareSecurity" & "] where 1=2"
                    Else
                        tmp_sql = "Select * from [" & ADConnectionManager.GetSQLTablesName() & "BRtblShareSecurity" & "] where 1=2"
                    End If

                    mGlob.OpenRecordsetEx(accessAllSharesSecuritydb, accessAllSharesSecuritytable, tmp_sql)

                    ''Add and commit each selected item.
                    For Each objAllSharesSecurityRecord In m_SecurityShareList
                        ' Each entry is added and committed separately by its own Update.
                        accessAllSharesSecuritytable.AddNew()
                        If IsNothing(ServerName) Then
                            ServerName = ""
                        End If

                        accessAllSharesSecuritytable("DomainName").Value = " "

                        accessAllSharesSecuritytable("ServerName").Value = objAllSharesSecurityRecord.ServerName
                        accessAllSharesSecuritytable("SecShareName").Value = ShareName
                        accessAllSharesSecuritytable("UserName").Value = objAllSharesSecurityRecord.UserName
                        accessAllSharesSecuritytable("Access Type").Value = objAllSharesSecurityRecord.AllowORDeny
                        accessAllSharesSecuritytable("Security").Value = objAllSharesSecurityRecord.Permission
                        accessAllSharesSecuritytable.Update()
                    Next

                    ' After the loop, the SQL-side handles are closed with the Ex helpers. The
                    ' Finally block then also passes the same handles to the Access-style close
                    ' helpers.
                    mGlob.CloseRecordsetEx(accessAllSharesSecuritytable)
                    mGlob.CloseDBConnectionEx(accessAllSharesSecuritydb)
                End If

            Catch ex As Exception
                ' Logs the error and skips the remaining entries; rows already updated are kept.
                mGlob.WriteToLog(Err.Number, ex.Message, "NTFSSecurityManagementSuite-Auditor-modglob", "SaveAllAccountsIntoDB")
            Finally
                ' Runs on both success and failure so the recordset and connection are always
                ' handed to the close helpers.
                Dim lclose As Boolean = True
                CloseRecordset(accessAllSharesSecuritytable, lclose)
                CloseConnection(accessAllSharesSecuritydb)
            End Try
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, "NTFSSecurityManagementSuite-Auditor-modglob", "SaveAllAccountsIntoDB")
        End Try
    End Sub
#End Region

End Class
