' Prepares and starts built-in report collection for a list of servers or domains. When a forced
' run is asked for, it first runs the Access or SQL Server clearing helpers against stored rows
' and status entries for each listed server, except for Report114. Report16 and Report17 then go
' straight to CollectData with a timestamp. Every other report checks, server by server, whether a
' status row already exists and gathers the servers that have none.
Option Strict Off
Option Explicit On

Imports Pelvera.NTFSManager.Common
Imports Pelvera.NTFSManager.Collector
Imports Pelvera.Windows.Application
Imports System.Runtime.InteropServices
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Public Class Reports

    Public Sub CollectBuiltinReports(ByVal strReportID As String, ByRef WndHandle As Integer, ByVal ABForced As Boolean, Optional ByRef varDomains As Object = vbNullString, Optional ByRef varDomainsUserName As Object = vbNullString, Optional ByRef VarDomainPassword As Object = vbNullString, Optional ByRef varServers As Object = vbNullString, Optional ByRef varServerUserName As Object = vbNullString, Optional ByRef VarServerPassword As Object = vbNullString)

        ' Any failing statement is skipped and execution continues, so one bad server entry or
        ' failed query does not stop the loops.
        On Error Resume Next


        Dim tsii As Short
        Dim i As Short
        Dim ReportSrcServer As Short
        Dim FilterCriteria As String
        Dim RepSrc As String
        Dim DomainFilter, varServersff As String
        Dim varArguments() As Object = Nothing
        Dim varDomain() As Object = Nothing
        Dim varServer() As Object = Nothing
        Dim varReportData() As Object = Nothing
        With m_objDataHandler
            .GGrid.ColumnCount = 0
            ReportSrcServer = 0
            i = 0
            ' Report114 never reaches the forced clearing below, whatever ABForced says.
            If StrComp(strReportID, "Report114") <> 0 Then
                If ABForced = True Then

                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                        'BackEndDatabase : 0 = Access/Mdb 
                        If Not IsNothing(varServers) And IsArray(varServers) Then
                            For tsii = 0 To UBound(varServers)
                                ' Blank server entries jump to the end of the outer loop and are
                                ' never processed.
                                If Trim(varServers(tsii)) = "" Then GoTo Label1
                                For i = 0 To UBound(Tables)
                                    varServersff = String.Empty
                                    varServersff = varServers(tsii)
                                    ' Any "\\" pair is removed, so "\\SRV01" becomes "SRV01";
                                    ' Replace on the next use then drops any remaining single
                                    ' backslashes.
                                    If varServersff.StartsWith("\\") Then
                                        varServersff = varServersff.Replace("\\", "").Trim
                                    End If
                                    ' The filter matches a single-space DomainName and the cleaned
                                    ' server name, and ReportIDFilter appends a further
                                    ' report-specific condition.
                                    DomainFilter = "DomainName = ' ' And ServerName = " & mGlob.Quotes(Replace(varServersff, "\", "")) & ReportIDFilter(strReportID)
                                    mGlob.Zap(Tables(i), .DbName("."), DomainFilter)
                                    ' This status filter uses the original, uncleaned server
                                    ' entry. Because of the Like prefix, "Report1%" also matches
                                    ' names such as "Report12".
                                    mGlob.Zap("tblStatus", .DbName("."), "Src=" & mGlob.Quotes(varServers(tsii)) & " And ReportName Like " & mGlob.Quotes(strReportID & "%"))
                                Next
Label1:
                            Next
                        End If
                    ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

                        'BackEndDatabase : 1 = SQL Server
                        If Not IsNothing(varServers) And IsArray(varServers) Then
                            For tsii = 0 To UBound(varServers)
                                If Trim(varServers(tsii)) = "" Then GoTo Label2
                                For i = 0 To UBound(Tables)
                                    RepSrc = String.Empty
                                    RepSrc = varServers(tsii)
                                    If RepSrc.StartsWith("\\") Then
                                        RepSrc = RepSrc.Replace("\\", "").Trim
                                    End If
                                    DomainFilter = "DomainName = ' ' And ServerName = " & mGlob.Quotes(Replace(RepSrc, "\", "")) & ReportIDFilter(strReportID)
                                    ' The SQL target name is built from NTFS_AUDITOR, a hyphen and
                                    ' the local machine name, for example "<value>-PC01".
                                    mGlob.ZapSQLTable(Tables(i), NTFSSecurityManagementSuiteCommon.mGlob.NTFS_AUDITOR & "-" & My.Computer.Name, DomainFilter)
                                    mGlob.ZapSQLTable("[BRtblStatus]", NTFSSecurityManagementSuiteCommon.mGlob.NTFS_AUDITOR & "-" & My.Computer.Name, "Src=" & mGlob.Quotes(varServers(tsii)) & " And ReportName Like " & mGlob.Quotes(strReportID & "%"))
                                Next
Label2:
                            Next
                        ElseIf Not IsNothing(varDomains) And IsArray(varDomains) Then
                            ' Domains are only considered when there is no usable server array,
                            ' and only on the SQL Server backend.
                            DeleteDomainShareCollection(varDomains, strReportID)
                        End If

                    End If

                End If
            End If
            If (StrComp(strReportID, "Report16") = 0 Or StrComp(strReportID, "Report17") = 0) Then
                varServersff = String.Empty
                ' The collection timestamp is the date from the VB6-compatible Format pattern,
                ' followed by a space and the current time of day.
                varServersff = VB6.Format(Today, " dd mmm yyyy") & " " & TimeOfDay
                CollectData(strReportID, WndHandle, varServersff, varDomains, varServers, varDomainsUserName, VarDomainPassword, varServerUserName, VarServerPassword)
                Exit Sub
            Else
                If Not IsNothing(varServers) And IsArray(varServers) Then
                    For tsii = 0 To UBound(varServers)
                        If Trim(varServers(tsii)) = "" Then GoTo Label3
                        ' A server is queued only when tblStatus has no row for this exact source
                        ' and report name.
                        If Not mGlob.HasData("Select ReportStatus from tblStatus" & " Where Src=" & mGlob.Quotes(varServers(tsii)) & "And ReportName=" & mGlob.Quotes(strReportID), .DbName(".")) Then
                            ReportSrcServer = ReportSrcServer + 1
                            ' The count is raised first, so the array always has one more slot
                            ' than entries. The first match gives ReportSrcServer = 1, indices
                            ' 0..1, and stores the server at index 0.
                            ReDim Preserve varReportData(ReportSrcServer)
                            varReportData(ReportSrcServer - 1) = varServers(tsii)
                        End If
Label3:
                    Next tsii
                End If
            End If
        End With
        ' The local arrays are released before returning. Report16 and Report17 exit earlier and
        ' do not reach this point.
        varReportData = Nothing
        varDomain = Nothing
        varServer = Nothing
    End Sub

End Class
