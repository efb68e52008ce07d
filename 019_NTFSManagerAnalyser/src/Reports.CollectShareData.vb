' Collects share data for one or two share reports by driving a late-bound COM object over two
' lists, local folders first and then domain folders. A name list with one or two report names
' decides how many passes run. In each pass, folders that already have a status row for that
' report are skipped. The rest are handed to the COM object's GetAllShares. Each folder is then
' marked in the status table, so later runs skip it.
Imports VB = Microsoft.VisualBasic
Imports System.Data.OleDb
Imports System.Runtime.InteropServices.ComTypes
Imports System
Imports Microsoft.Win32
Imports System.Security.AccessControl
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports NTFSSecurityManagementSuiteCommon
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.ApplicationServices

Partial Public Class Reports

#Region "Private methods&function"

    ''' <summary>
    ''' The folder, exclusion and share arguments are loosely typed Objects, and the folder lists
    ''' are only used when they are arrays. The exclusion and all-shares arguments go straight to
    ''' GetAllShares without being checked.
    ''' </summary>
    Private Sub CollectData(ByRef ReportName As String, ByRef WndHandle As Integer, ByVal TypeofFolder As String, Optional ByRef DomainFolderToAnalyse As Object = Nothing, Optional ByRef FolderToAnalyse As Object = Nothing, Optional ByRef DomainExclusionList As Object = Nothing, Optional ByRef DomainAllSharesToAnalyse As Object = Nothing, Optional ByRef ExclusionList As Object = Nothing, Optional ByRef AllSharesToAnalyse As Object = Nothing)
        Dim IsInterdependent As Boolean
        Dim j As Short
        Dim p As Short
        Dim i As Short
        Dim k As Short
        Dim m As Short
        Dim objNTFSCmd As Object
        Dim CurrentReportName As String
        Dim AllSharesName() As String = Nothing
        Dim FolderToAnalyseData() As Object = Nothing
        Dim DomainFolderToAnalyseData() As Object = Nothing
        Dim ShareSecurityOK As Boolean
        Dim db As NTFSManagerAnalyser.DataHandler
        db = m_objDataHandler
        ' Setting ColumnCount to zero clears every column from the shared grid before new data is
        ' gathered.
        db.GGrid.ColumnCount = 0
        p = 0
        k = 0
        ' Only "Report17" gets a second name and turns on ShareSecurityOK, which is what makes the
        ' share-security pass run.
        If ReportName = "Report17" Then
            AllSharesName = New String() {"Report16", "Report17"}
            ShareSecurityOK = True
        Else
            AllSharesName = New String() {"Report16"}
            ShareSecurityOK = False
        End If
        ' The object is created by ProgID and late bound, so its members are resolved only at run
        ' time.
        objNTFSCmd = CreateObject("NTFSSecAuditorRPT.Resources")
        With objNTFSCmd
            .WndHandle = WndHandle
            .ErrorLogFileName = m_objDataHandler.GStr_Path & "PelveraNTFSSecurityManagementSuiteErrorLog.Log"
            .DBFileName = db.DbName(".")

        End With
        Dim pRs As Object = Nothing
        Dim pRs2 As Object = Nothing
        Dim pRs3 As Object = Nothing
        ' A query with "Where 1=2" returns no rows but keeps the table's columns, so each
        ' recordset passed to the COM object carries only the table layout. The share-security
        ' recordset is opened only for the report that runs the security pass.
        If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            objNTFSCmd.IsMDB = False
            ' If this query fails, the method returns at once and no folder is processed.
            If Not GetSQLRecordSet(pRs, pRs2, NTFS_AUDITOR & "-" & My.Computer.Name, "Select * from [" & m_objDataHandler.Gstr_TableTimeStamp & "tblShare] Where 1=2") Then Exit Sub
            objNTFSCmd.rsShareProp = pRs2
            If ReportName = "Report17" Then
                If Not GetSQLRecordSet(pRs, pRs3, NTFS_AUDITOR & "-" & My.Computer.Name, "Select * from [" & m_objDataHandler.Gstr_TableTimeStamp & "tblShareSecurity] Where 1=2") Then Exit Sub
                objNTFSCmd.rsShareSecurity = pRs3
            End If
        ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            objNTFSCmd.IsMDB = True
        End If
        ' Local folder pass; p counts the folders still to be collected for the current report
        ' name.
        If Not IsNothing(FolderToAnalyse) = True Then
            If IsArray(FolderToAnalyse) = True Then
                For i = 0 To UBound(AllSharesName)
                    ' The list holds a second name only when ShareSecurityOK is true, so this test
                    ' passes for every index that exists.
                    If i = 0 Or ((i = 1) And (ShareSecurityOK = True)) Then
                        p = 0
                        For j = 0 To UBound(FolderToAnalyse)
                            ' Blank or whitespace-only entries are ignored and are never sent to
                            ' the COM object.
                            If Trim(FolderToAnalyse(j)) <> "" Then
                                Dim ReportStatusSQL = String.Empty
                                Dim ReportStatusDatabase = String.Empty
                                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                                    ReportStatusSQL = "Select ReportStatus from tblStatus Where Src=" & Quotes(FolderToAnalyse(j)) & "And ReportName =" & Quotes(AllSharesName(i))
                                    ReportStatusDatabase = db.DbName(".")
                                ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                                    ReportStatusSQL = "Select ReportStatus from [" & m_objDataHandler.Gstr_TableTimeStamp & "tblStatus] Where [Src]=" & Quotes(FolderToAnalyse(j)) & "And [ReportName] =" & Quotes(AllSharesName(i))
                                    ReportStatusDatabase = NTFS_AUDITOR & "-" & My.Computer.Name
                                End If


                                ' A status row for this folder and report means it was already
                                ' collected. Example: if two of three folders have no status row,
                                ' p ends at 2 and only those two are gathered.
                                If Not (HasData(ReportStatusSQL, ReportStatusDatabase)) Then
                                    p = p + 1
                                    ' ReDim to (p) gives p+1 slots and only index p-1 is filled,
                                    ' so the array always ends with one empty slot. With p=2 the
                                    ' indices are 0 to 2, and index 2 stays Nothing.
                                    ReDim Preserve FolderToAnalyseData((p))
                                    FolderToAnalyseData(p - 1) = FolderToAnalyse(j)
                                End If
                            End If
                        Next
                        If p > 0 Then
                            ' Interdependent is true only on the second, share-security pass.
                            IsInterdependent = IIf(i = 1 And ShareSecurityOK = True, True, False)
                            ' Existing share-security rows for these folders are deleted before
                            ' the COM object collects them again.
                            If IsInterdependent = True Then DeleteShareSecurityData(FolderToAnalyseData, "")
                            ' The final False marks these as local folders; the domain pass passes
                            ' True.
                            objNTFSCmd.GetAllShares(FolderToAnalyseData, ExclusionList, AllSharesToAnalyse, IsInterdependent, False)
                            ' DoEvents lets the window process pending messages after the possibly
                            ' long collection call.
                            System.Windows.Forms.Application.DoEvents()
                            CurrentReportName = AllSharesName(i)
                            For m = 0 To UBound(FolderToAnalyseData)
                                ' This check skips the trailing empty slot left by ReDim Preserve.
                                If Trim(FolderToAnalyseData(m)) <> "" Then

                                    ' The status row written here is what the HasData check finds
                                    ' on later runs. IIf evaluates both arguments, so DbName and
                                    ' SingleSQLDbName are both called even though only one result
                                    ' is used.
                                    SetStatus(FolderToAnalyseData(m), AllSharesName(i), IIf(NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, db.DbName("."), db.SingleSQLDbName(".")), Nothing, TypeofFolder)
                                End If
                            Next
                        End If
                    End If
                    ' The array is reset so the next report name builds its own list from empty.
                    FolderToAnalyseData = Nothing
                Next
            End If
        End If
        ' Domain folder pass, run with the same steps as the local pass. It uses k as its counter,
        ' deletes with DeleteDomainShareSecurityData, and passes True to GetAllShares.
        If Not IsNothing(DomainFolderToAnalyse) = True Then
            If IsArray(DomainFolderToAnalyse) = True Then
                For i = 0 To UBound(AllSharesName)
                    If i = 0 Or ((i = 1) And (ShareSecurityOK = True)) Then
                        k = 0
                        For j = 0 To UBound(DomainFolderToAnalyse)
                            If Trim(DomainFolderToAnalyse(j)) <> "" Then
                                Dim ReportStatusSQL = String.Empty
                                Dim ReportStatusDatabase = String.Empty
                                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                                    ReportStatusSQL = "Select ReportStatus from tblStatus Where Src=" & Quotes(DomainFolderToAnalyse(j)) & "And ReportName =" & Quotes(AllSharesName(i))
                                    ReportStatusDatabase = db.DbName(".")
                                ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                                    ReportStatusSQL = "Select ReportStatus from [" & m_objDataHandler.Gstr_TableTimeStamp & "tblStatus] Where Src=" & Quotes(DomainFolderToAnalyse(j)) & "And ReportName =" & Quotes(AllSharesName(i))
                                    ReportStatusDatabase = NTFS_AUDITOR & "-" & My.Computer.Name
                                End If
                                If Not (HasData(ReportStatusSQL, ReportStatusDatabase)) Then
                                    k = k + 1
                                    ' As in the local pass, the array keeps one empty trailing
                                    ' slot, which the loop below skips.
                                    ReDim Preserve DomainFolderToAnalyseData((k))
                                    DomainFolderToAnalyseData(k - 1) = DomainFolderToAnalyse(j)
                                End If
                            End If
                        Next
                        If k > 0 Then
                            ' As in the local pass, Interdependent is true only when the
                            ' share-security pass runs.
                            IsInterdependent = IIf(i = 1 And ShareSecurityOK = True, True, False)
                            If IsInterdependent = True Then DeleteDomainShareSecurityData(DomainFolderToAnalyseData, "")
                            objNTFSCmd.GetAllShares(DomainFolderToAnalyseData, DomainExclusionList, DomainAllSharesToAnalyse, IsInterdependent, True)
                            System.Windows.Forms.Application.DoEvents()
                            CurrentReportName = AllSharesName(i)
                            For m = 0 To UBound(DomainFolderToAnalyseData)
                                If Trim(DomainFolderToAnalyseData(m)) <> "" Then


                                    ' This writes the status row for each domain folder with the
                                    ' same database choice as the local pass.
                                    SetStatus(DomainFolderToAnalyseData(m), AllSharesName(i), IIf(NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, db.DbName("."), db.SingleSQLDbName(".")), Nothing, TypeofFolder)
                                End If

                            Next
                        End If
                    End If
                    ' The array is cleared so the next report name builds its own list.
                    DomainFolderToAnalyseData = Nothing
                Next
            End If
        End If
        ' These references are dropped so the COM object and handler can be released after both
        ' passes.
        db = Nothing
        AllSharesName = Nothing
        objNTFSCmd = Nothing
        ' This is the same backend test that opened the recordsets, so only recordsets opened
        ' above are closed here.
        If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseRecordsetEx(pRs2)
            CloseRecordsetEx(pRs3)
            CloseDBConnectionEx(pRs)
        End If

    End Sub

#End Region

End Class
