' Collects the network shares of each listed server and stores their share details, and in summary
' mode their share security as well, through the Reports class's save helpers. CollectShares picks
' its report passes from the report id and prepares an ARKInfo COM object, which is also given
' empty SQL Server recordsets when that back end is active. For each non-blank server it clears
' that server's status rows and the shares table, builds a status query, runs the enumeration and
' reads the discovered share paths back. Each path is split into computer and share name and
' queried through SharesPermissions. The results go into the class fields m_ShareList and
' m_SecurityShareList, which are recreated for every share before the save methods run.
Imports Microsoft.VisualBasic.Compatibility
Imports System.Data.OleDb
Imports Microsoft.Win32.Registry
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSAuditorManager.NTFSSecurityDescriptorMgrLib
Imports System.IO

Partial Public Class Reports


#Region " Reports "

#End Region


    ''' <summary>
    ''' serverList is ByRef and is rewritten in place (leading backslashes stripped), so the caller
    ''' sees trimmed names afterwards. In interactive mode userNames and userPasswords must have an
    ''' entry at every index used in serverList.
    ''' </summary>
    Private Sub CollectShares(ByRef reportId As String, ByRef returnCode As Integer, ByVal reportTitle As String, _
                    Optional ByRef objectList As Object = Nothing, _
                    Optional ByRef serverList As Object = Nothing, _
                    Optional ByRef filterList As Object = Nothing, _
                    Optional ByRef optionList As Object = Nothing, _
                    Optional ByRef userNames As Object = Nothing, _
                    Optional ByRef userPasswords As Object = Nothing)

        ' True only for Report17; it enables the second pass, which also collects share security.
        Dim includeSummary As Boolean
        Dim serverIndex As Short
        Dim statusIndex As Short
        ' Counts servers with no status row in the current pass; it is reset at the start of each
        ' pass.
        Dim pendingCount As Short
        Dim reportIndex As Short
        Dim arkInfo As Object
        Dim shareList As List(Of String)
        Dim sharePermissions As SharesPermissions
        Dim dbConnection As Object
        Dim rsShares As Object
        Dim rsStatus As Object
        Dim rsError As Object
        Dim rsOther As Object

        Dim computerName As String
        Dim reportList() As String = Nothing
        Dim skippedServers() As Object
        ' Grown one slot at a time with ReDim Preserve and set back to Nothing after every pass.
        Dim pendingServers() As Object = Nothing
        skippedServers = Nothing
        shareList = New List(Of String)

        computerName = String.Empty

        sharePermissions = New SharesPermissions

        dbConnection = Nothing
        rsShares = Nothing
        rsOther = Nothing
        rsStatus = Nothing
        rsError = Nothing

        Dim dbName As String
        Dim query As String
        Dim sharePath As String
        Dim shareName As String

        With objDataHandler
            .GGrid.ColumnCount = 0
            pendingCount = 0
            statusIndex = 0

            objDataHandler.GStr_Resource = "Reports"
            objDataHandler.GStr_Tab = "Reports-Enumeration-Shares"

            ' Example: "Report17" gives reportList {Report16, Report17} and two passes, the second
            ' one collecting security too; any other id gives a single Report16 pass that collects
            ' share info only.
            If reportId = "Report17" Then 'Only Total Permission On Shares
                ReDim reportList(1)
                reportList(0) = "Report16"
                reportList(1) = "Report17"
                includeSummary = True
            Else
                ReDim reportList(0)
                reportList(0) = "Report16"
                includeSummary = False
            End If

            ' Created late-bound by ProgID; its error log is placed in the folder held in
            ' GStr_Path.
            arkInfo = CreateObject("NTFSSecSuiteSupport.ARKInfo")

            With arkInfo
                .bstrInteractive = objDataHandler.GStr_Interactive
                .ErrorLogFileName = objDataHandler.GStr_Path & "PelveraNTFSSecurityManagementSuiteErrorLog.Log"
            End With
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ' The "where 1=2" filter returns no rows, so each recordset carries only the
                ' table's columns before being handed to ARKInfo; if any open fails the method
                ' returns before collecting anything.
                If Not (mGlob.GetSQLRecordSet(dbConnection, rsShares, ADConnectionManager.GetSQLDBName, "Select * from [" & ADConnectionManager.GetSQLTablesName & "EnumerationtblShares] where 1=2")) Then Exit Sub
                If Not (mGlob.GetSQLRecordSet(dbConnection, rsStatus, ADConnectionManager.GetSQLDBName, "Select * from [" & ADConnectionManager.GetSQLTablesName & "EnumerationtblStatus] where 1=2")) Then Exit Sub
                If Not (mGlob.GetSQLRecordSet(dbConnection, rsError, ADConnectionManager.GetSQLDBName, "Select * from  [" & ADConnectionManager.GetSQLTablesName & "EnumerationtblError] where 1=2")) Then Exit Sub
                arkInfo.IsMDB = False
                arkInfo.rsSQLConnct = rsShares
                arkInfo.rsStatus = rsStatus
                arkInfo.rsErrorInfo = rsError
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ' The Access back end gives ARKInfo no recordsets, only the IsMDB flag.
                arkInfo.IsMDB = True
            End If

            ' Nothing is collected unless serverList is a non-Nothing array.
            If Not IsNothing(serverList) And IsArray(serverList) Then
                For reportIndex = 0 To UBound(reportList)
                    ' Index 1 exists only when includeSummary is set, so each entry in reportList
                    ' gets its own pass over all servers.
                    If reportIndex = 0 Or (reportIndex = 1 And includeSummary = True) Then
                        pendingCount = 0
                        For serverIndex = 0 To UBound(serverList)
                            ' Blank or whitespace-only server entries are skipped entirely.
                            If Not Trim(serverList(serverIndex)) = "" Then
                                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                                    ' Removes this server's status rows for the current collection
                                    ' key. The source is matched with a "\\" prefix, so "FS01" is
                                    ' matched as "\\FS01".
                                    mGlob.Zap("tblStatus", _
                                                                  .DbName("Enumerator"), _
                                                                  "Src=" & _
                                                                  mGlob.Quotes("\\" & serverList(serverIndex)) & _
                                                                  " And ReportName=" & mGlob.Quotes(.CollectionKey()))
                                Else
                                    mGlob.ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName & "EnumerationtblStatus]", _
                                                                          .SingleSQLDbName("Enumerator"), _
                                                                          "Src=" & _
                                                                          mGlob.Quotes("\\" & serverList(serverIndex)) & _
                                                                          " And ReportName=" & mGlob.Quotes(.CollectionKey()))
                                End If
                                query = String.Empty
                                dbName = String.Empty

                                ' In non-interactive runs the Enumerator database or its SQL
                                ' tables are checked before any query is run against them.
                                If objDataHandler.GStr_Interactive = "N" Then
                                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                                        .CheckDb("Enumerator")
                                    ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                                        .CheckSQLDBTables("Enumerator")
                                    End If
                                End If

                                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                                    dbName = .DbName("Enumerator")
                                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                                    dbName = .SingleSQLDbName("Enumerator")
                                End If

                                ' Selects ReportStatus for the same server and collection key; the
                                ' query runs at the HasData check below.
                                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then


                                    query = "Select [ReportStatus] " & _
                                        "from tblstatus where [Src] = " & _
                                        mGlob.Quotes("\\" & serverList(serverIndex)) & _
                                        " And [ReportName] = " & mGlob.Quotes(.CollectionKey())

                                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

                                    query = "Select [ReportStatus] " & _
                                        "from [" & ADConnectionManager.GetSQLTablesName & _
                                        "Enumerationtblstatus] " & _
                                        "where [Src] = " & _
                                        mGlob.Quotes("\\" & serverList(serverIndex)) & _
                                        " And [ReportName] = " & mGlob.Quotes(.CollectionKey())

                                End If

                                ' An empty filter clears the whole shares table for every server,
                                ' so the table then holds only what this server's enumeration
                                ' writes.
                                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                                    mGlob.Zap("[tblShares]", .DbName("Enumerator"), "")
                                Else
                                    mGlob.ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName & "EnumerationtblShares]", dbName, "")
                                End If

                                ' When the status query finds no data, the server is appended.
                                ' Example: with one pending server, ReDim Preserve gives upper
                                ' bound 1 and fills index 0.
                                If mGlob.HasData(query, dbName) = False Then

                                    pendingCount = pendingCount + 1
                                    ReDim Preserve pendingServers(pendingCount)
                                    pendingServers(pendingCount - 1) = serverList(serverIndex)

                                End If

                                ' "\\FS01" becomes "FS01". On a second pass the name is already
                                ' trimmed, so it is left unchanged.
                                serverList(serverIndex) = serverList(serverIndex).ToString.TrimStart("\"c)
                                ' Non-interactive runs pass empty credentials; interactive runs
                                ' pass the credentials stored at the same index as the server.
                                If objDataHandler.GStr_Interactive = "N" Then
                                    arkInfo.EnumerateObjectsEx(serverList(serverIndex), .CollectionKey(), dbName, String.Empty, String.Empty)
                                Else
                                    arkInfo.EnumerateObjectsEx(serverList(serverIndex), .CollectionKey(), dbName, userNames(serverIndex), userPasswords(serverIndex))
                                End If
                                ' A fresh list for each server, filled with the share paths read
                                ' back from the enumeration database.
                                shareList = New List(Of String)
                                ReadSharesfromEnumerationDB(serverList(serverIndex), shareList)

                                For Each sharePath In shareList
                                    Try

                                        ' Paths from which no computer name can be taken are
                                        ' skipped. Example: "\\FS01\Data" gives computer FS01 and,
                                        ' through GetFileName, share "Data".
                                        If mGlob.GetComputerNameFromUncPath(sharePath, computerName) = True Then

                                            shareName = Path.GetFileName(sharePath)

                                            sharePermissions = New SharesPermissions

                                            ' Both fields are recreated per share so that entries
                                            ' from the previous share are not saved again.
                                            m_SecurityShareList = New List(Of ACE_ShareInformation)
                                            m_ShareList = New List(Of ACE_ShareInformation)

                                            ' The summary pass fetches both the share info and the
                                            ' security info.
                                            If includeSummary = True And reportIndex = 1 Then
                                                sharePermissions.GetShareInfo(computerName, shareName, sharePath, m_ShareList)
                                                sharePermissions.GetShareSecurityInfo(computerName, shareName, sharePath, m_SecurityShareList)

                                                ' In summary mode a share is stored only when its
                                                ' security info returned entries; the m_ShareList list from
                                                ' GetShareInfo does not decide it.
                                                If m_SecurityShareList.Count > 0 Then
                                                    saveAllSharesIntoDB(computerName, shareName)
                                                    saveAllSharesSecurityIntoDB(computerName, shareName)
                                                End If

                                            Else
                                                ' A plain pass stores the share only when
                                                ' GetShareInfo returned at least one entry.
                                                sharePermissions.GetShareInfo(computerName, shareName, sharePath, m_ShareList)

                                                If m_ShareList.Count > 0 Then
                                                    saveAllSharesIntoDB(computerName, shareName)
                                                End If

                                            End If
                                            sharePermissions = Nothing

                                        End If

                                    Catch ex As Exception
                                        ' A failure on one share is logged from the Err object and
                                        ' the loop moves on to the next share.
                                        mGlob.WriteToLog(Err.Number, Err.Description, "Reports", "CollectShares - Foreach")
                                    End Try
                                Next

                            End If
                        Next
                    End If
                    ' Cleared at the end of each report pass, whether or not that pass ran.
                    pendingServers = Nothing
                Next reportIndex
            End If

            ' Points the tab name back at the caller's report, e.g. "Reports-Report17".
            objDataHandler.GStr_Tab = "Reports-" & reportId
        End With
        reportList = Nothing
        arkInfo = Nothing

        ' Only the SQL Server path opened recordsets; this closes rsShares, rsOther and the
        ' connection.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            mGlob.CloseRecordsetEx(rsShares)
            mGlob.CloseRecordsetEx(rsOther)
            mGlob.CloseDBConnectionEx(dbConnection)
        End If

    End Sub

End Class
