' Gathers group membership for a report by handing server and domain sources to an external
' UsersGroups COM component, one group at a time. When asked, it first deletes the earlier result
' rows and status rows for each source and group pair so that they are collected again. Sources
' that already have a status row are skipped. After each collection a status row named
' reportId-group is written for each source, which lets a repeated run resume where it stopped.
' GroupSort turns each prefixed group entry into a bare name plus the type label passed with it to
' the component.
Imports NTFSSecurityManagementSuiteCommon
Partial Public Class Reports

    ''' <summary>
    ''' Group entries carry a two-character prefix that is stripped before use, e.g. "..Domain
    ''' Users" becomes "Domain Users". groups must be an array whenever servers or domains is one,
    ''' since it is indexed without a check. Servers are queried with the last GetGroupMembers
    ''' argument False and domains with True.
    ''' </summary>
    Private Sub CollectGroupMembers(ByRef reportId As String, ByRef windowHandle As Int32, ByRef clearExisting As Boolean, Optional ByRef domains As Object = Nothing, Optional ByRef servers As Object = Nothing, Optional ByRef groups As Object = Nothing)
        ' Int16 counters cap each list at 32767 entries; larger inputs overflow.
        Dim itemIndex, memberIndex, domainCount, serverCount, groupIndex, tableIndex As Int16
        Dim reportObject As Object
        Dim criteria, statusName As String
        Dim serverList As Object()
        Dim domainList As Object()
        Dim groupList As Object()
        Dim groupTypes() As Object
        Dim statusText, statusFile As String
        groupTypes = Nothing
        serverList = Nothing
        domainList = Nothing
        groupList = Nothing
        With objDataHandler
            If clearExisting = True Then
                If Not (IsNothing(servers)) And IsArray(servers) Then
                    For groupIndex = 0 To UBound(groups)
                        If Trim(groups(groupIndex)) <> "" Then
                            For itemIndex = 0 To UBound(servers)
                                If Trim(servers(itemIndex)) <> "" Then
                                    For tableIndex = 0 To UBound(Tables)
                                        ' Server rows are keyed by a single-space DomainName and
                                        ' the server name with backslashes removed, so "\\FS01"
                                        ' matches ServerName FS01, while the tblStatus row uses
                                        ' the source exactly as given.
                                        criteria = "DomainName = ' ' And GroupName = " & mGlob.Quotes(Mid(groups(groupIndex), 3)) & " And ServerName = " & mGlob.Quotes(Replace(servers(itemIndex), "\", "")) & ReportIdCondition(reportId)
                                        mGlob.Zap(Tables(tableIndex), .DbName("."), criteria)
                                        ' Removing the status row is what makes the later pass
                                        ' treat this source as not yet collected.
                                        mGlob.Zap("tblStatus", .DbName("."), "Src=" & mGlob.Quotes(servers(itemIndex)) & " And ReportName = " & mGlob.Quotes(reportId & "-" & groups(groupIndex)))
                                    Next tableIndex
                                End If
                            Next itemIndex
                        End If
                    Next groupIndex
                End If
                If Not (IsNothing(domains)) And IsArray(domains) Then
                    For groupIndex = 0 To UBound(groups)
                        If Trim(groups(groupIndex)) <> "" Then
                            For itemIndex = 0 To UBound(domains)
                                If Trim(domains(itemIndex)) <> "" Then
                                    For tableIndex = 0 To UBound(Tables)
                                        ' Domain rows are matched by domain and group only, with
                                        ' no server condition.
                                        criteria = "DomainName = " & mGlob.Quotes(domains(itemIndex)) & " And GroupName = " & mGlob.Quotes(Mid(groups(groupIndex), 3)) & ReportIdCondition(reportId)
                                        mGlob.Zap(Tables(tableIndex), .DbName("."), criteria)
                                        mGlob.Zap("tblStatus", .DbName("."), "Src=" & mGlob.Quotes(domains(itemIndex)) & " And ReportName = " & mGlob.Quotes(reportId & "-" & groups(groupIndex)))
                                    Next tableIndex
                                End If
                            Next itemIndex
                        End If
                    Next groupIndex
                End If
            End If

            .GGrid.ColumnCount = 0
            serverCount = 0
            domainCount = 0
            ' One component instance serves every group and source in both passes and is released
            ' at the end; its window handle, error log, database file and report id are set before
            ' any call.
            reportObject = CreateObject("ARKRpt70.UsersGroups")
            reportObject.WndHandle = windowHandle
            reportObject.ErrorLogFileName = objDataHandler.GStr_Path & "PelveraNTFSSecurityManagementSuiteErrorLog.Log"
            reportObject.DBFileName = .DbName(".")
            reportObject.ReportID = reportId
            If Not (IsNothing(servers)) And IsArray(servers) Then
                For groupIndex = 0 To UBound(groups)
                    If Trim(groups(groupIndex)) <> "" Then
                        ' The counter is reset for each group so that each group builds its own
                        ' pending list.
                        serverCount = 0
                        For itemIndex = 0 To UBound(servers)
                            If Trim(servers(itemIndex)) <> "" Then
                                statusText = "Select ReportStatus from tblStatus Where Src=" & mGlob.Quotes(servers(itemIndex)) & " And ReportName = " & mGlob.Quotes(reportId & "-" & groups(groupIndex))
                                statusFile = .DbName(".")
                                ' Sources that already have a status row for this report and group
                                ' are left out, so only unreported ones are queried. The row
                                ' written later is named reportId-group, which the test matches.
                                If Not (mGlob.HasData(statusText, statusFile)) Then
                                    serverCount = serverCount + 1
                                    ' ReDim Preserve to serverCount leaves one extra trailing
                                    ' slot: with two pending servers the array has three slots and
                                    ' the last is Nothing, which the Trim check in the status loop
                                    ' skips.
                                    ReDim Preserve serverList(serverCount)
                                    serverList(serverCount - 1) = servers(itemIndex)
                                End If
                            End If
                        Next itemIndex
                        If serverCount > 0 Then
                            ' The second slot stays Nothing. GroupSort still gives it a type
                            ' ("CustomUser") and an empty name.
                            groupList = New Object(1) {}
                            groupList(0) = groups(groupIndex)
                            ' GroupSort rewrites groupList(0) in place to the bare name and fills
                            ' groupTypes with one label per slot.
                            Call GroupSort(groupList, groupTypes)
                            reportObject.GetGroupMembers(serverList, groupList, groupTypes, False)
                            ' The status name keeps the prefixed group entry, matching the skip
                            ' test and the clearing queries.
                            statusName = reportId & "-" & groups(groupIndex)
                            For memberIndex = 0 To UBound(serverList)
                                ' The status goes to the Access file or to the SQL database name,
                                ' depending on the configured back end.
                                If Trim(serverList(CInt(memberIndex))) <> "" Then Call SetCollectionStatus(serverList(CInt(memberIndex)), statusName, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, .DbName("."), .SingleSQLDbName(".")), Nothing, Nothing)
                            Next memberIndex
                        End If
                    End If
                    ' Erasing at the end of each group lets the next ReDim Preserve start from an
                    ' empty list instead of carrying over the previous group's sources.
                    Erase serverList
                    Erase groupList
                    Erase groupTypes
                Next groupIndex
            End If
            If Not (IsNothing(domains)) And IsArray(domains) Then
                For groupIndex = 0 To UBound(groups)
                    If Trim(groups(groupIndex)) <> "" Then
                        domainCount = 0
                        For itemIndex = 0 To UBound(domains)
                            If Trim(domains(itemIndex)) <> "" Then
                                ' Here statusFile holds the query and statusText the database
                                ' name; the HasData call takes them in the same
                                ' query-then-database order as the server pass.
                                statusFile = "Select ReportStatus from tblStatus Where Src=" & mGlob.Quotes(domains(itemIndex)) & " And ReportName = " & mGlob.Quotes(reportId & "-" & groups(groupIndex))
                                statusText = .DbName(".")
                                If Not (mGlob.HasData(statusFile, statusText)) Then
                                    domainCount = domainCount + 1
                                    ReDim Preserve domainList(domainCount)
                                    domainList(domainCount - 1) = domains(itemIndex)
                                End If
                            End If
                        Next itemIndex
                        If domainCount > 0 Then
                            groupList = New Object(1) {}
                            groupList(0) = groups(groupIndex)
                            Call GroupSort(groupList, groupTypes)
                            ' The True argument marks the sources as domains.
                            reportObject.GetGroupMembers(domainList, groupList, groupTypes, True)
                            statusName = reportId & "-" & groups(groupIndex)
                            For memberIndex = 0 To UBound(domainList)
                                If Trim(domainList(CInt(memberIndex))) <> "" Then Call SetCollectionStatus(domainList(CInt(memberIndex)), statusName, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, .DbName("."), .SingleSQLDbName(".")), Nothing, Nothing)
                            Next memberIndex
                        End If
                    End If
                    Erase domainList
                    Erase groupList
                    Erase groupTypes
                Next groupIndex
            End If
            reportObject = Nothing
        End With
    End Sub
    ''' <summary>
    ''' Both arrays are changed in place: names lose their two-character prefix, and groupTypes is
    ''' resized to the same bounds.
    ''' </summary>
    Private Sub GroupSort(ByRef groupNames As Object(), ByRef groupTypes As Object())
        Dim index As Int16
        ReDim groupTypes(UBound(groupNames))
        For index = 0 To UBound(groupNames)
            If Left(groupNames(CInt(index)), 2) = ".." Then
                groupNames(CInt(index)) = Mid(groupNames(CInt(index)), 3)
                Select Case groupNames(CInt(index))
                    ' A ".." prefix marks a built-in group: a name in this list is typed Global
                    ' and any other is typed Local.
                    Case "Domain Admins", "Domain Guests", "Domain Users", "Domain Computers", "Domain Controllers", "Enterprise Admins", "Schema Admins", "Pre-Windows 2000 Compatible Access" : groupTypes(CInt(index)) = "Global"
                    Case Else : groupTypes(CInt(index)) = "Local"
                End Select
            Else
                ' Otherwise the second character gives the type and the first is not inspected:
                ' "xLSales" yields CustomLocal with name Sales, "xGAdmins" yields CustomGlobal,
                ' and any other character yields CustomUser.
                groupTypes(CInt(index)) = "Custom" & IIf(Mid(groupNames(CInt(index)), 2, 1) = "L", "Local", IIf(Mid(groupNames(CInt(index)), 2, 1) = "G", "Global", "User"))
                groupNames(CInt(index)) = Mid(groupNames(CInt(index)), 3)
            End If
        Next index
    End Sub
End Class
