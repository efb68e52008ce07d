' Gathers group membership for a report, either from named servers or from domains, into the
' report database. When asked to, it first deletes earlier rows for each source and group pair. It
' then hands each group, with only the sources that have no status row yet, to the UsersGroups COM
' object. It records a status row per source so a rerun skips finished work. GroupSort turns each
' group entry's two-character prefix into a type tag for that call and strips the prefix from the
' name.
Imports Microsoft.VisualBasic.ControlChars
Imports Microsoft.VisualBasic.Compatibility
Imports Pelvera.NTFSManager.Reports
Imports NTFSSecurityManagementSuiteCommon

Partial Public Class Reports

    ''' <summary>
    ''' groups must be an array whenever servers or domains is one, because every pass takes UBound
    ''' of it. Each groups entry carries a two-character prefix that is dropped with Mid$(…, 3)
    ''' before it is matched or stored.
    ''' </summary>
    Private Sub CollectGroupMembers(ByRef reportId As String, ByRef windowHandle As Integer, ByRef clearExisting As Boolean, Optional ByRef domains As Object = Nothing, Optional ByRef servers As Object = Nothing, Optional ByRef groups As Object = Nothing)
        Dim sourceIndex As Short, memberIndex As Short, domainCount As Short, serverCount As Short, groupIndex As Short, tableIndex As Short
        Dim usersGroups As Object
        Dim criteria As String, groupReportName As String
        Dim domainList(), groupList(), groupTypes() As Object
        Dim serverList() As Object
        serverList = Nothing
        domainList = Nothing
        groupList = Nothing
        groupTypes = Nothing
        With m_objDataHandler
            ' Both clear-out passes delete rows in every table listed in Tables, plus the
            ' tblStatus row. Without that status row gone, the collection loops below would treat
            ' the pair as already done.
            If clearExisting = True Then
                If IsNothing(servers) = False And IsArray(servers) Then
                    For groupIndex = 0 To UBound(groups)
                        If Trim$(groups(groupIndex)) <> "" Then
                            For sourceIndex = 0 To UBound(servers)
                                If Trim$(servers(sourceIndex)) <> "" Then
                                    For tableIndex = 0 To UBound(Tables)
                                        ' Server rows are matched with a blank DomainName.
                                        ' Backslashes are removed from the server name, so
                                        ' "\\SRV1" matches rows stored as "SRV1". The tblStatus
                                        ' delete below still uses the raw server string.
                                        criteria = "DomainName = ' ' And GroupName = " & Quotes(Mid$(groups(groupIndex), 3)) & " And ServerName = " & Quotes(Replace$(servers(sourceIndex), "\", "")) & ReportIDFilter(reportId)
                                        Zap(Tables(tableIndex), .DbName("."), criteria)
                                        Zap("tblStatus", .DbName("."), "Src=" & Quotes(servers(sourceIndex)) & " And ReportName = " & Quotes(reportId & "-" & _
                                        groups(groupIndex)))
                                    Next tableIndex
                                End If
                            Next sourceIndex
                        End If
                    Next groupIndex
                End If
                If IsNothing(domains) = False And IsArray(domains) Then
                    For groupIndex = 0 To UBound(groups)
                        If Trim$(groups(groupIndex)) <> "" Then
                            For sourceIndex = 0 To UBound(domains)
                                If Trim$(domains(sourceIndex)) <> "" Then
                                    For tableIndex = 0 To UBound(Tables)
                                        criteria = "DomainName = " & Quotes(domains(sourceIndex)) & " And GroupName = " & Quotes(Mid$(groups(groupIndex), 3)) & ReportIDFilter(reportId)
                                        Zap(Tables(tableIndex), .DbName("."), criteria)
                                        Zap("tblStatus", .DbName("."), "Src=" & Quotes(domains(sourceIndex)) & " And ReportName = " & Quotes(reportId & "-" & _
                                        groups(groupIndex)))
                                    Next tableIndex
                                End If
                            Next sourceIndex
                        End If
                    Next groupIndex
                End If
            End If
            ' Resets the shared grid's columns before new data is gathered.
            .GGrid.ColumnCount = 0
            serverCount = 0
            domainCount = 0
            ' One COM instance serves every group and source in this call. It writes into the same
            ' database file and error log in the suite's path.
            usersGroups = CreateObject("ARKRpt70.UsersGroups")
            usersGroups.WndHandle = windowHandle
            usersGroups.ErrorLogFileName = m_objDataHandler.GStr_Path & "PelveraNTFSSecurityManagementSuiteErrorLog.Log"
            usersGroups.DBFileName = .DbName(".")
            usersGroups.ReportID = reportId
            If IsNothing(servers) = False And IsArray(servers) Then
                For groupIndex = 0 To UBound(groups)
                    If Trim$(groups(groupIndex)) <> "" Then
                        ' The count is reset for each group, so each GetGroupMembers call gets
                        ' only that group's pending servers.
                        serverCount = 0
                        For sourceIndex = 0 To UBound(servers)
                            If Trim$(servers(sourceIndex)) <> "" Then
                                ' A status row for this source and "reportId-group" means the pair
                                ' was already collected, so it is left out.
                                If HasData("Select ReportStatus from tblStatus Where Src=" & Quotes(servers(sourceIndex)) & " And ReportName = " & Quotes(reportId & "-" & groups(groupIndex)), .DbName(".")) = False Then
                                    serverCount = serverCount + 1
                                    ' The array always has one more slot than there are entries.
                                    ' For example, with two pending servers it holds indexes 0 to
                                    ' 2, and index 2 is empty. The Trim check before SetStatus
                                    ' skips that blank slot.
                                    ReDim Preserve serverList(serverCount)
                                    serverList(serverCount - 1) = servers(sourceIndex)
                                End If
                            End If
                        Next sourceIndex
                        If serverCount > 0 Then
                            ' Two slots are made and only the first is filled, so GroupSort also
                            ' runs over the empty second entry.
                            ReDim groupList(1)
                            groupList(0) = groups(groupIndex)
                            GroupSort(groupList, groupTypes)
                            ' The last argument is False for the server list here and True for the
                            ' domain list below.
                            usersGroups.GetGroupMembers(serverList, groupList, groupTypes, False)
                            groupReportName = reportId & "-" & groups(groupIndex)
                            For memberIndex = 0 To UBound(serverList)
                                If Trim$(serverList(memberIndex)) <> "" Then
                                    ' Marks each server done for this group. With an Access back
                                    ' end it writes to DbName, otherwise to SingleSQLDbName.
                                    SetStatus(serverList(memberIndex), groupReportName, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, .DbName("."), .SingleSQLDbName(".")), Nothing, Nothing)
                                End If
                            Next memberIndex
                        End If
                    End If
                    ' Clearing the arrays after every group, whether or not it was processed,
                    ' stops sources and types from one group reaching the next.
                    Erase serverList
                    Erase groupList
                    Erase groupTypes
                Next groupIndex
            End If
            ' Same flow as the server pass, but keyed by domain name.
            If IsNothing(domains) = False And IsArray(domains) Then
                For groupIndex = 0 To UBound(groups)
                    If Trim$(groups(groupIndex)) <> "" Then
                        domainCount = 0
                        For sourceIndex = 0 To UBound(domains)
                            If Trim$(domains(sourceIndex)) <> "" Then
                                If HasData("Select ReportStatus from tblStatus Where Src=" & Quotes(domains(sourceIndex)) & " And ReportName = " & Quotes(reportId & "-" & groups(groupIndex)), .DbName(".")) = False Then
                                    domainCount = domainCount + 1
                                    ReDim Preserve domainList(domainCount)
                                    domainList(domainCount - 1) = domains(sourceIndex)
                                End If
                            End If
                        Next sourceIndex
                        If domainCount > 0 Then
                            ReDim groupList(1)
                            groupList(0) = groups(groupIndex)
                            GroupSort(groupList, groupTypes)
                            ' domainList has the same trailing blank slot as serverList, skipped
                            ' by the Trim check in the loop below.
                            usersGroups.GetGroupMembers(domainList, groupList, groupTypes, True)
                            groupReportName = reportId & "-" & groups(groupIndex)
                            For memberIndex = 0 To UBound(domainList)
                                If Trim$(domainList(memberIndex)) <> "" Then
                                    SetStatus(domainList(memberIndex), groupReportName, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, .DbName("."), .SingleSQLDbName(".")), Nothing, Nothing)
                                End If
                            Next memberIndex
                        End If
                    End If
                    Erase domainList
                    Erase groupList
                    Erase groupTypes
                Next groupIndex
            End If
        End With
        ' Drops the reference to the COM object once all groups are done.
        usersGroups = Nothing
    End Sub

    ''' <summary>
    ''' Rewrites groupNames in place, removing each entry's prefix, and fills a parallel types array
    ''' of the same upper bound.
    ''' </summary>
    Private Sub GroupSort(ByRef groupNames() As Object, ByRef types() As Object)
        ReDim types(UBound(groupNames))
        Dim index As Short
        For index = 0 To UBound(groupNames)
            ' A ".." prefix marks a built-in group. The well-known domain-wide names listed below
            ' are typed Global, and any other name is typed Local. For example, "..Domain Users"
            ' becomes "Domain Users" with type "Global".
            If Left(groupNames(index), 2) = ".." Then
                groupNames(index) = Mid(groupNames(index), 3)
                Select Case groupNames(index)
                    Case "Domain Admins", "Domain Guests", "Domain Users", "Domain Computers", "Domain Controllers", "Enterprise Admins", "Schema Admins", "Pre-Windows 2000 Compatible Access"
                        types(index) = "Global"
                    Case Else
                        types(index) = "Local"
                End Select
            Else
                ' Otherwise the second character picks the type: "L" gives CustomLocal, "G" gives
                ' CustomGlobal, and anything else gives CustomUser. For example, "xGSales" becomes
                ' "Sales" with type "CustomGlobal".
                types(index) = "Custom" & IIf(Mid(groupNames(index), 2, 1) = "L", "Local", IIf(Mid(groupNames(index), 2, 1) = "G", "Global", "User"))
                groupNames(index) = Mid(groupNames(index), 3)
            End If
        Next index
    End Sub
End Class
