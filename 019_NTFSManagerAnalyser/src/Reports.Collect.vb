Imports Microsoft.VisualBasic.Compatibility
Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports NTFSManagerAnalyser.clsMakeReports
Imports NTFSSecurityManagementSuiteCommon

Partial Public Class Reports

    Public Sub Collect(ByVal strReportID As String, ByRef WndHandle As Integer, ByVal ABForced As Boolean, Optional ByRef varDomains As Object = Nothing, Optional ByRef varServers As Object = Nothing, Optional ByRef varGroups As Object = Nothing, Optional ByRef varSharedFolders As Object = Nothing, Optional ByRef collectionstatus As String = Nothing, Optional ByVal TaskName As String = Nothing, Optional ByVal IsPowerSearch As Boolean = False)
        On Error Resume Next
        Dim o As Short, Domains As Short, nSrv As Short, nDomain As Short
        Dim mHDb As Object
        Dim strCls As String
        Dim mDomainName As String
        Dim status() As Object = Nothing
        Dim strDomains() As Object = Nothing
        Dim strServerNames() As Object = Nothing
        Dim strServerStatus() As Object = Nothing
        Dim mHostName As String
        Dim mServerName As String
        Dim mReportID As String
        Dim ServerCount As Long
        Dim ServerName As String

        Dim objDBHandler As DataHandler = m_objDataHandler

        objDBHandler.GGrid.ColumnCount = 0
        nSrv = 0
        nDomain = 0

        If strReportID = "Report222" Or strReportID = "Report211" Or strReportID = "Report213" Or strReportID = "Report214" Or strReportID = "Report224" Then
            CollectSharedFolderPermissions(strReportID, WndHandle, ABForced, ObjectTypeEnum.ObjectTypeFolders, varSharedFolders, collectionstatus)
            Exit Sub
        ElseIf IsPowerSearch And strReportID = "Report255" Then
            SearchSharedFolderPermissions(ReportName, WndHandle, ABForced, ObjectTypeEnum.ObjectTypeFolders, varSharedFolders, collectionstatus)
            Exit Sub
        ElseIf IsPowerSearch And strReportID = "Report256" Then
            SearchSharedFolderPermissions(ReportName, WndHandle, ABForced, collectionstatus)
            Exit Sub
        ElseIf strReportID = "Report223" Or strReportID = "Report212" Or strReportID = "Report215" Or strReportID = "Report225" Then
            CollectSharedFolderPermissions(strReportID, WndHandle, ABForced, ObjectTypeEnum.ObjectTypeFiles, varSharedFolders, collectionstatus)
            Exit Sub
        End If

        If strReportID <> "Report114" Then
            If ABForced = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    If Not IsNothing(varServers) And IsArray(varServers) Then
                        For o = 0 To UBound(varServers)
                            If Trim(varServers(o)) <> "" Then
                                For Domains = 0 To UBound(Tables)

                                    mHostName = String.Empty
                                    mHostName = varServers(o)

                                    If mHostName.StartsWith("\\") = True Then
                                        mHostName = mHostName.Replace("\\", "").Trim()
                                    End If

                                    strCls = "DomainName = ' ' And ServerName = " & Quotes(Replace(mHostName, "\", "", 1)) & ReportIDFilter(strReportID)
                                    Zap(Tables(Domains), objDBHandler.DbName("."), strCls)
                                    Zap("tblStatus", objDBHandler.DbName("."), "Src=" & Quotes(varServers(o)) & " And ReportName Like " & Quotes(strReportID & "%"))
                                Next
                            End If
                        Next
                    End If
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    If Not IsNothing(varServers) And IsArray(varServers) Then
                        For o = 0 To UBound(varServers)
                            If Trim(varServers(o)) <> "" Then
                                For Domains = 0 To UBound(Tables)

                                    mHostName = String.Empty
                                    mHostName = varServers(o)

                                    If mHostName.StartsWith("\\") = True Then
                                        mHostName = mHostName.Replace("\\", "").Trim()
                                    End If

                                    strCls = "DomainName = ' ' And ServerName = " & Quotes(Replace(mHostName, "\", "", 1)) & ReportIDFilter(strReportID)
                                    ZapSQLTable(Tables(Domains), mGlob.NTFS_AUDITOR & "-" & My.Computer.Name, strCls)
                                    ZapSQLTable("[BRtblStatus]", mGlob.NTFS_AUDITOR & "-" & My.Computer.Name, "Src=" & Quotes(varServers(o)) & " And ReportName Like " & Quotes(strReportID & "%"))
                                Next
                            End If
                        Next
                    ElseIf Not IsNothing(varDomains) And IsArray(varDomains) Then
                        DeleteDomainShareCollection(varDomains, strReportID)
                    End If
                End If
            End If
        End If

        If strReportID = "Report114" Then
            CollectGroupMembers(strReportID, WndHandle, ABForced, varDomains, varServers, varGroups)
            Exit Sub
        End If

        If strReportID = "Report16" Or strReportID = "Report17" Then
            mDomainName = String.Empty
            mDomainName = VB6.Format(Today, " dd mmm yyyy") & " " & TimeOfDay
            Call CollectData(strReportID, WndHandle, mDomainName, varDomains, varServers, Nothing, Nothing, Nothing, Nothing)
            Exit Sub
        End If

        If Not IsNothing(varServers) And IsArray(varServers) Then
            For o = 0 To UBound(varServers)
                If Trim(varServers(o)) <> "" Then
                    If HasData("Select ReportStatus from tblStatus Where Src=" & Quotes(varServers(o)) & "And ReportName=" & Quotes(strReportID), objDBHandler.DbName(".")) = False Then
                        nSrv = nSrv + 1
                        ReDim Preserve status(nSrv)
                        status(nSrv - 1) = varServers(o)
                    End If
                End If

            Next
        End If

        If EnumMode = 1 Then
            If strReportID = "Report2" Or strReportID = "Report3" Or strReportID = "Report5" Or strReportID = "Report6" Or strReportID = "Report7" Then


                ServerCount = 0
                For o = 0 To UBound(varServers)
                    mServerName = String.Empty
                    ServerName = String.Empty
                    mReportID = String.Empty
                    If Trim(varServers(o)) <> "" Then
                        mReportID = varServers(o)
                        If InStr(mReportID, "\") Then
                            mServerName = Mid(mReportID, InStr(mReportID, "\") + 1)
                            mServerName = "\\" & mServerName

                            ServerName = Mid(mReportID, 1, InStr(mReportID, "\") - 1)

                        End If

                        If HasData("Select ReportStatus from tblStatus Where Src=" & Quotes(mServerName) & "And ReportName=" & Quotes(strReportID), objDBHandler.DbName(".")) = False Then
                            ServerCount = ServerCount + 1
                            ReDim Preserve strServerNames(ServerCount)
                            ReDim Preserve strServerStatus(ServerCount)
                            strServerNames(ServerCount - 1) = mServerName
                            strServerStatus(ServerCount - 1) = ServerName
                        End If
                    End If

                Next

            End If
        End If

        If Not IsNothing(varDomains) And IsArray(varDomains) Then
            For o = 0 To UBound(varDomains)
                If Trim(varDomains(o)) <> "" Then
                    If HasData("Select ReportStatus from tblStatus Where Src=" & Quotes(varDomains(o)) & "And ReportName=" & Quotes(strReportID), objDBHandler.DbName(".")) = False Then
                        nDomain = nDomain + 1
                        ReDim Preserve strDomains(nDomain)
                        strDomains(nDomain - 1) = varDomains(o)
                    End If
                End If

            Next
        End If

        If nSrv = 0 And nDomain = 0 Then Exit Sub

        Select Case strReportID
            Case "Report1"
                mHDb = CreateObject("NTFSSecAuditorRPT.ARKStandardReports")
                mHDb.WndHandle = WndHandle
                mHDb.ErrorLogFileName = m_objDataHandler.GStr_Path & "PelveraNTFSSecurityManagementSuiteErrorLog.Log"
                mHDb.DBFileName = objDBHandler.DbName(".")
                If Not IsNothing(varDomains) And IsArray(varDomains) Then mHDb.GetTrustDetails(strDomains)
                mHDb = Nothing
            Case "Report2"
                mHDb = CreateObject("NTFSSecAuditorRPT.ARKStandardReports")
                mHDb.WndHandle = WndHandle
                mHDb.ErrorLogFileName = m_objDataHandler.GStr_Path & "PelveraNTFSSecurityManagementSuiteErrorLog.Log"
                mHDb.DBFileName = objDBHandler.DbName(".")
                If EnumMode = 1 Then
                    If Not IsNothing(varServers) And IsArray(varServers) Then
                        Call mHDb.GetADHostInfo(strServerNames, strServerStatus, False)
                    End If
                End If
                If Not IsNothing(varDomains) And IsArray(varDomains) Then mHDb.GetHostsInfo(strDomains)
                mHDb = Nothing
            Case "Report3"
                mHDb = CreateObject("NTFSSecAuditorRPT.ARKStandardReports")
                mHDb.WndHandle = WndHandle
                mHDb.ErrorLogFileName = m_objDataHandler.GStr_Path & "PelveraNTFSSecurityManagementSuiteErrorLog.Log"
                mHDb.DBFileName = objDBHandler.DbName(".")
                If EnumMode = 1 Then
                    If Not IsNothing(varServers) And IsArray(varServers) Then
                        Call mHDb.GetADOSType(strServerNames, strServerStatus, False)
                    End If
                End If
                If Not IsNothing(varDomains) And IsArray(varDomains) Then mHDb.GetOSType(strDomains)
                mHDb = Nothing
            Case "Report4"
                mHDb = CreateObject("NTFSSecAuditorRPT.ARKStandardReports")
                mHDb.WndHandle = WndHandle
                mHDb.ErrorLogFileName = m_objDataHandler.GStr_Path & "PelveraNTFSSecurityManagementSuiteErrorLog.Log"
                mHDb.DBFileName = objDBHandler.DbName(".")
                If Not IsNothing(varDomains) And IsArray(varDomains) Then mHDb.GetDomainInfo(strDomains)
                mHDb = Nothing
            Case "Report5"
                mHDb = CreateObject("NTFSSecAuditorRPT.ARKStandardReports")
                mHDb.WndHandle = WndHandle
                mHDb.ErrorLogFileName = m_objDataHandler.GStr_Path & "PelveraNTFSSecurityManagementSuiteErrorLog.Log"
                mHDb.DBFileName = objDBHandler.DbName(".")
                If EnumMode = 1 Then
                    If Not IsNothing(varServers) And IsArray(varServers) Then
                        Call mHDb.GetADApplicationServers(strServerNames, strServerStatus, False)
                    End If
                End If
                If Not IsNothing(varDomains) And IsArray(varDomains) Then mHDb.GetApplicationServers(strDomains)
                mHDb = Nothing
            Case "Report6"
                mHDb = CreateObject("NTFSSecAuditorRPT.ARKStandardReports")
                mHDb.WndHandle = WndHandle
                mHDb.ErrorLogFileName = m_objDataHandler.GStr_Path & "PelveraNTFSSecurityManagementSuiteErrorLog.Log"
                mHDb.DBFileName = objDBHandler.DbName(".")
                If EnumMode = 1 Then
                    If Not IsNothing(varServers) And IsArray(varServers) Then
                        Call mHDb.GetADServiceInfo(strServerNames, strServerStatus, False)
                    End If
                End If
                If Not IsNothing(varDomains) And IsArray(varDomains) Then mHDb.GetServiceInfo(strDomains)
                mHDb = Nothing
            Case "Report7"
                mHDb = CreateObject("NTFSSecAuditorRPT.ARKStandardReports")
                mHDb.WndHandle = WndHandle
                mHDb.ErrorLogFileName = m_objDataHandler.GStr_Path & "PelveraNTFSSecurityManagementSuiteErrorLog.Log"
                mHDb.DBFileName = objDBHandler.DbName(".")
                If EnumMode = 1 Then
                    If Not IsNothing(varServers) And IsArray(varServers) Then
                        Call mHDb.GetADAuditStatus(strServerNames, strServerStatus, False)
                    End If
                End If
                If Not IsNothing(varDomains) And IsArray(varDomains) Then mHDb.GetAuditStatus(strDomains)
                mHDb = Nothing
            Case "Report8"
                mHDb = CreateObject("ARKRpt70.UsersGroups")
                mHDb.WndHandle = WndHandle
                mHDb.ErrorLogFileName = m_objDataHandler.GStr_Path & "PelveraNTFSSecurityManagementSuiteErrorLog.Log"
                mHDb.DBFileName = objDBHandler.DbName(".")
                mHDb.ReportID = strReportID
                If Not IsNothing(varServers) And IsArray(varServers) Then
                    Call mHDb.GetServerUsers(status, False)
                    Call mHDb.GetServerGroups(status, False)
                End If
                If Not IsNothing(varDomains) And IsArray(varDomains) Then
                    Call mHDb.GetServerUsers(strDomains, True)
                    Call mHDb.GetServerGroups(strDomains, True)
                End If
                mHDb = Nothing
            Case "Report9", "Report11", "Report12"
                mHDb = CreateObject("ARKRpt70.UsersGroups")
                mHDb.WndHandle = WndHandle
                mHDb.ErrorLogFileName = m_objDataHandler.GStr_Path & "PelveraNTFSSecurityManagementSuiteErrorLog.Log"
                mHDb.DBFileName = objDBHandler.DbName(".")
                mHDb.ReportID = strReportID
                If Not IsNothing(varServers) And IsArray(varServers) Then Call mHDb.GetServerUsers(status, False)
                If Not IsNothing(varDomains) And IsArray(varDomains) Then Call mHDb.GetServerUsers(strDomains, True)
                mHDb = Nothing
            Case "Report13"
                mHDb = CreateObject("ARKRpt70.UsersGroups")
                mHDb.WndHandle = WndHandle
                mHDb.ErrorLogFileName = m_objDataHandler.GStr_Path & "PelveraNTFSSecurityManagementSuiteErrorLog.Log"
                mHDb.DBFileName = objDBHandler.DbName(".")
                mHDb.ReportID = strReportID
                If Not IsNothing(varServers) And IsArray(varServers) Then Call mHDb.GetPasswordSettings(status, False)
                If Not IsNothing(varDomains) And IsArray(varDomains) Then Call mHDb.GetPasswordSettings(strDomains, True)
                mHDb = Nothing
            Case "Report10"
                mHDb = CreateObject("ARKRpt70.UsersGroups")
                mHDb.WndHandle = WndHandle
                mHDb.ErrorLogFileName = m_objDataHandler.GStr_Path & "PelveraNTFSSecurityManagementSuiteErrorLog.Log"
                mHDb.DBFileName = objDBHandler.DbName(".")
                mHDb.ReportID = strReportID
                If Not IsNothing(varServers) And IsArray(varServers) Then Call mHDb.GetServerGroups(status, False)
                If Not IsNothing(varDomains) And IsArray(varDomains) Then Call mHDb.GetServerGroups(strDomains, True)
                mHDb = Nothing
            Case "Report15"
                mHDb = CreateObject("ARKRpt70.UsersGroups")
                mHDb.WndHandle = WndHandle
                mHDb.ErrorLogFileName = m_objDataHandler.GStr_Path & "PelveraNTFSSecurityManagementSuiteErrorLog.Log"
                mHDb.DBFileName = objDBHandler.DbName(".")
                mHDb.ReportID = strReportID
                If Not IsNothing(varServers) And IsArray(varServers) Then Call mHDb.GetSplLogonUsers(status, False)
                If Not IsNothing(varDomains) And IsArray(varDomains) Then Call mHDb.GetSplLogonUsers(strDomains, True)
                mHDb = Nothing
            Case "Report301"
                mHDb = CreateObject("ARKRpt70.UsersGroups")
                mHDb.WndHandle = WndHandle
                mHDb.ErrorLogFileName = m_objDataHandler.GStr_Path & "PelveraNTFSSecurityManagementSuiteErrorLog.Log"
                mHDb.DBFileName = objDBHandler.DbName(".")
                mHDb.ReportID = strReportID
                If Not IsNothing(varServers) And IsArray(varServers) Then Call mHDb.GetLoggedOnUsers(status, False)
                If Not IsNothing(varDomains) And IsArray(varDomains) Then Call mHDb.GetLoggedOnUsers(strDomains, True)
                mHDb = Nothing
            Case "Report302"
                mHDb = CreateObject("NTFSSecAuditorRPT.Resources")
                mHDb.WndHandle = WndHandle
                mHDb.ErrorLogFileName = m_objDataHandler.GStr_Path & "PelveraNTFSSecurityManagementSuiteErrorLog.Log"
                mHDb.DBFileName = objDBHandler.DbName(".")
                If Not IsNothing(varServers) And IsArray(varServers) Then Call mHDb.GetPrinters(status, False)
                If Not IsNothing(varDomains) And IsArray(varDomains) Then Call mHDb.GetPrinters(strDomains, True)
                mHDb = Nothing
            Case "Report303"
                mHDb = CreateObject("NTFSSecAuditorRPT.Resources")
                mHDb.WndHandle = WndHandle
                mHDb.ErrorLogFileName = m_objDataHandler.GStr_Path & "PelveraNTFSSecurityManagementSuiteErrorLog.Log"
                mHDb.DBFileName = objDBHandler.DbName(".")
                If Not IsNothing(varServers) And IsArray(varServers) Then Call mHDb.GetDrives(status, False)
                If Not IsNothing(varDomains) And IsArray(varDomains) Then Call mHDb.GetDrives(strDomains, True)
                mHDb = Nothing
            Case "Report304"
                mHDb = CreateObject("NTFSSecAuditorRPT.Resources")
                mHDb.WndHandle = WndHandle
                mHDb.ErrorLogFileName = m_objDataHandler.GStr_Path & "PelveraNTFSSecurityManagementSuiteErrorLog.Log"
                mHDb.DBFileName = objDBHandler.DbName(".")
                If Not IsNothing(varServers) And IsArray(varServers) Then Call mHDb.GetScheduledTasks(status, False)
                If Not IsNothing(varDomains) And IsArray(varDomains) Then Call mHDb.GetScheduledTasks(strDomains, True)
                mHDb = Nothing
            Case "Report305"
                mHDb = CreateObject("ARKRpt70.SystemInfo")
                mHDb.WndHandle = WndHandle
                mHDb.ErrorLogFileName = m_objDataHandler.GStr_Path & "PelveraNTFSSecurityManagementSuiteErrorLog.Log"
                mHDb.DBFileName = objDBHandler.DbName(".")
                If Not IsNothing(varServers) And IsArray(varServers) Then Call mHDb.GetApplications(status, False)
                If Not IsNothing(varDomains) And IsArray(varDomains) Then Call mHDb.GetApplications(strDomains, True)
                mHDb = Nothing
                ''' POLICIES
            Case "Report318"
                mHDb = CreateObject("ARKRpt70.UsersGroups")
                mHDb.WndHandle = WndHandle
                mHDb.ErrorLogFileName = m_objDataHandler.GStr_Path & "PelveraNTFSSecurityManagementSuiteErrorLog.Log"
                mHDb.DBFileName = objDBHandler.DbName(".")
                If Not IsNothing(varServers) And IsArray(varServers) Then Call mHDb.GetPrivileges(status, False)
                If Not IsNothing(varDomains) And IsArray(varDomains) Then Call mHDb.GetPrivileges(strDomains, True)
                mHDb = Nothing
        End Select


        'PERMISSIONS

        If EnumMode <> 1 Then
            If (nSrv > 0) Then
                If strReportID <> "Report114" Then
                    For o = 0 To nSrv - 1
                        If Trim(status(o)) <> "" Then Call SetStatus(status(o), strReportID, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, objDBHandler.DbName("."), objDBHandler.SingleSQLDbName(".")), Nothing, Nothing)
                    Next o
                End If
            End If
            If (nDomain > 0) Then
                If strReportID <> "Report114" Then
                    For o = 0 To nDomain - 1
                        If Trim(strDomains(o)) <> "" Then Call SetStatus(strDomains(o), strReportID, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, objDBHandler.DbName("."), objDBHandler.SingleSQLDbName(".")), Nothing, Nothing)
                    Next o
                End If
            End If
        Else
            If strReportID = "Report2" Or strReportID = "Report3" Or strReportID = "Report5" Or strReportID = "Report6" Or strReportID = "Report7" Then
                If (nSrv > 0) Then
                    If strReportID <> "Report114" Then
                        For o = 0 To nSrv - 1
                            If Trim(strServerNames(o)) <> "" Then Call SetStatus(strServerNames(o), strReportID, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, objDBHandler.DbName("."), objDBHandler.SingleSQLDbName(".")), Nothing, Nothing)
                        Next o
                    End If
                End If
            Else
                If (nSrv > 0) Then
                    If strReportID <> "Report114" Then
                        For o = 0 To nSrv - 1
                            If Trim(status(o)) <> "" Then Call SetStatus(status(o), strReportID, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, objDBHandler.DbName("."), objDBHandler.SingleSQLDbName(".")), Nothing, Nothing)
                        Next o
                    End If
                End If
                If (nDomain > 0) Then
                    If strReportID <> "Report114" Then
                        For o = 0 To nDomain - 1
                            If Trim(strDomains(o)) <> "" Then Call SetStatus(strDomains(o), strReportID, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, objDBHandler.DbName("."), objDBHandler.SingleSQLDbName(".")), Nothing, Nothing)
                        Next o
                    End If
                End If
            End If
        End If
        objDBHandler = Nothing

        Erase status
        Erase strDomains
        Erase strServerNames

    End Sub

End Class
