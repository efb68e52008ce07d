Option Strict Off
Option Explicit On

Imports NTFSSecurityManagementSuiteCommon

Namespace NtfsSecurityReports
Partial Module ReportHelpers


#Region "Permission Manager"

    Public Sub GetSavedShareFolderListforApplyCAP(ByVal strTaskName As String, ByRef lstItems As List(Of String), ByRef Applymode As Boolean, ByRef IncludeFiles As Boolean)
        Dim GobjDbConn As Object = Nothing
        Dim GobjRs As Object = Nothing

        Dim blnCn As Boolean = False
        Dim blnRs As Boolean = False

        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                GobjDbConn = CreateObject("ADODB.Connection") 'Open Connection
                blnCn = OpenConnection(GobjDbConn, GObj_DataHandler.DbName(PERMISSION_MANAGER))
            Else
                blnCn = OpenDBConnectionEx(GobjDbConn, GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
            End If
            If blnCn = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    GobjRs = CreateObject("ADODB.Recordset")
                    blnRs = OpenRecordSet(GobjRs, "Select * from [tblApplyCAPSharedFoldersList] where [TaskName]=" & Quotes(strTaskName), GobjDbConn, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    blnRs = mGlob.OpenRecordsetEx(GobjDbConn, GobjRs, "Select * from [PermissionManagertblApplyCAPSharedFoldersList] where [TaskName]=" & Quotes(strTaskName))
                End If

                If blnRs = True Then
                    If (Err.Number = 0) Then
                        While Not (GobjRs.Eof)
                            If (Not IsDBNull(GobjRs("Folder Path").value)) Then
                                lstItems.Add(GobjRs("Folder Path").value.ToString)
                            End If

                            Applymode = IIf(GobjRs("Include subFolders").Value = "Y", True, False)        '14 March 2008
                            IncludeFiles = IIf(GobjRs("Include Files").Value = "Y", True, False)          '14 March 2008
                            GobjRs.Movenext()
                        End While
                    End If
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(GobjRs)
                    Else
                        CloseRecordsetEx(GobjRs)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(GobjDbConn)
                Else
                    CloseDBConnectionEx(GobjDbConn)
                End If
            End If

        Catch GENEx As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetSavedSearchShareFolderListforApplyCAP")
            CloseAfterError(GobjRs, GobjDbConn, blnRs, blnCn)
        End Try
    End Sub


#End Region

#Region "Manager Power Search"

    Public Sub GetManagerSavedShareFolderList(ByVal strTaskName As String, ByRef lstItems() As Object)
        Dim GobjDbConn As Object = Nothing
        Dim GobjRs As Object = Nothing

        Dim blnCn As Boolean = False
        Dim blnRs As Boolean = False

        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                GobjDbConn = CreateObject("ADODB.Connection") 'Open Connection
                blnCn = OpenConnection(GobjDbConn, Gobj_Manager_DataHandler.DbName(MANAGER_POWER_SEARCH))
            Else
                blnCn = OpenDBConnectionEx(GobjDbConn, Gobj_Manager_DataHandler.SingleSQLDbName(MANAGER_POWER_SEARCH))
            End If
            If blnCn = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    GobjRs = CreateObject("ADODB.Recordset")
                    blnRs = OpenRecordSet(GobjRs, "Select * from [tblSharedFoldersList] where [TaskName]=" & Quotes(strTaskName), GobjDbConn, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    blnRs = mGlob.OpenRecordsetEx(GobjDbConn, GobjRs, "Select * from [" & Gobj_Manager_DataHandler.GetTableResName(MANAGER_POWER_SEARCH) & "tblSharedFoldersList] where [TaskName]=" & Quotes(strTaskName))
                End If

                If blnRs = True Then
                    If (Err.Number = 0) Then
                        Dim ind As Integer = 0
                        While Not (GobjRs.Eof)
                            ind = ind + 1
                            ReDim Preserve lstItems(ind)
                            If (Not IsDBNull(GobjRs("Folder Path").value)) Then
                                lstItems(ind - 1) = GobjRs("Folder Path").value.ToString
                            End If

                            GobjRs.Movenext()
                        End While
                    End If
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(GobjRs)
                    Else
                        CloseRecordsetEx(GobjRs)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(GobjDbConn)
                Else
                    CloseDBConnectionEx(GobjDbConn)
                End If
            End If

        Catch GENEx As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetManagerSavedShareFolderList")
            CloseAfterError(GobjRs, GobjDbConn, blnRs, blnCn)
        End Try
    End Sub

    Public Sub GetManagerSelectedAceList(ByVal strTaskName As String, ByRef lstItems As List(Of String))
        Dim GobjDbConn As Object = Nothing
        Dim GobjRs As Object = Nothing

        Dim blnCn As Boolean = False
        Dim blnRs As Boolean = False

        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                GobjDbConn = CreateObject("ADODB.Connection") 'Open Connection
                blnCn = OpenConnection(GobjDbConn, Gobj_Manager_DataHandler.DbName(MANAGER_POWER_SEARCH))
            Else
                blnCn = OpenDBConnectionEx(GobjDbConn, Gobj_Manager_DataHandler.SingleSQLDbName(MANAGER_POWER_SEARCH))
            End If
            If blnCn = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    GobjRs = CreateObject("ADODB.Recordset")
                    blnRs = OpenRecordSet(GobjRs, "Select * from [tblSelectedAceTypes] where [TaskName]=" & Quotes(strTaskName), GobjDbConn, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    blnRs = mGlob.OpenRecordsetEx(GobjDbConn, GobjRs, "Select * from [" & Gobj_Manager_DataHandler.GetTableResName(MANAGER_POWER_SEARCH) & "tblSelectedAceTypes] where [TaskName]=" & Quotes(strTaskName))
                End If

                If blnRs = True Then
                    If (Err.Number = 0) Then
                        Dim Name As String
                        While Not (GobjRs.Eof)
                            Name = GobjRs("Name").value.ToString
                            If (Not IsDBNull(Name)) Then
                                If Not lstItems.Contains(Name) Then
                                    lstItems.Add(Name)
                                End If
                            End If
                            GobjRs.Movenext()
                        End While
                    End If
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(GobjRs)
                    Else
                        CloseRecordsetEx(GobjRs)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(GobjDbConn)
                Else
                    CloseDBConnectionEx(GobjDbConn)
                End If
            End If

        Catch GENEx As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetManagerSelectedAceList")
            CloseAfterError(GobjRs, GobjDbConn, blnRs, blnCn)
        End Try
    End Sub

#End Region

#Region "Power Search"

    Public Sub GetSelectedAceList(ByVal strTaskName As String, ByRef lstItems As List(Of String))
        Dim GobjDbConn As Object = Nothing
        Dim GobjRs As Object = Nothing

        Dim blnCn As Boolean = False
        Dim blnRs As Boolean = False

        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                GobjDbConn = CreateObject("ADODB.Connection") 'Open Connection
                blnCn = OpenConnection(GobjDbConn, GObj_DataHandler.DbName(POWER_SEARCH))
            Else
                blnCn = OpenDBConnectionEx(GobjDbConn, GObj_DataHandler.SingleSQLDbName(POWER_SEARCH))
            End If
            If blnCn = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    GobjRs = CreateObject("ADODB.Recordset")
                    blnRs = OpenRecordSet(GobjRs, "Select * from [tblSelectedAceTypes] where [TaskName]=" & Quotes(strTaskName), GobjDbConn, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    blnRs = mGlob.OpenRecordsetEx(GobjDbConn, GobjRs, "Select * from [" & GObj_DataHandler.GetTableResName(POWER_SEARCH) & "tblSelectedAceTypes] where [TaskName]=" & Quotes(strTaskName))
                End If

                If blnRs = True Then
                    If (Err.Number = 0) Then
                        Dim Name As String
                        While Not (GobjRs.Eof)
                            Name = GobjRs("Name").value.ToString
                            If (Not IsDBNull(Name)) Then
                                If Not lstItems.Contains(Name) Then
                                    lstItems.Add(Name)
                                End If
                            End If
                            GobjRs.Movenext()
                        End While
                    End If
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(GobjRs)
                    Else
                        CloseRecordsetEx(GobjRs)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(GobjDbConn)
                Else
                    CloseDBConnectionEx(GobjDbConn)
                End If
            End If

        Catch GENEx As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetSelectedAceList")
            CloseAfterError(GobjRs, GobjDbConn, blnRs, blnCn)
        End Try
    End Sub


    Public Sub GetReportDetailsforCopy(ByVal ReportName As String, ByRef blnIsAllUsers As Boolean, ByRef SourceShareProfileName As String, ByRef TargetShareProfileName As String, Optional ByRef Description As String = Nothing, Optional ByRef User As Boolean = True, Optional ByRef LocalGroup As Boolean = True, Optional ByRef GlobalGroup As Boolean = True)

        Dim GobjDbConn As Object = Nothing
        Dim GobjRs As Object = Nothing

        Dim blnCn As Boolean = False
        Dim blnRs As Boolean = False

        Dim ReportType As String = String.Empty

        Dim User1 As String = String.Empty
        Dim LocalGroup1 As String = String.Empty
        Dim GlobalGroup1 As String = String.Empty

        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                GobjDbConn = CreateObject("ADODB.Connection") 'Open Connection
                blnCn = OpenConnection(GobjDbConn, GObj_DataHandler.DbName(PERMISSION_MANAGER))
            Else
                blnCn = OpenDBConnectionEx(GobjDbConn, GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
            End If
            If blnCn = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    GobjRs = CreateObject("ADODB.Recordset")
                    blnRs = OpenRecordSet(GobjRs, "Select * from [tblCopySearchReports] where [TaskName]=" & Quotes(ReportName), GobjDbConn, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    blnRs = mGlob.OpenRecordsetEx(GobjDbConn, GobjRs, "Select * from [" & "PermissionManagertblCopySearchReports] where [TaskName]=" & Quotes(ReportName))
                End If

                If blnRs = True Then
                    Err.Clear()
                    If (Err.Number = 0) Then
                        Description = GobjRs("Description").value.ToString
                        ReportType = GobjRs("Type").value.ToString
                        SourceShareProfileName = GobjRs("SourceShareProfile").value.ToString
                        TargetShareProfileName = GobjRs("TargetShareProfile").value.ToString
                        User1 = GobjRs("User").value.ToString
                        LocalGroup1 = GobjRs("LocalGroup").value.ToString
                        GlobalGroup1 = GobjRs("GlobalGroup").value.ToString
                        blnIsAllUsers = IIf(ReportType = "Y", True, False)
                        User = IIf(User1 = "Y", True, False)
                        LocalGroup = IIf(LocalGroup1 = "Y", True, False)
                        GlobalGroup = IIf(GlobalGroup1 = "Y", True, False)
                    End If
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(GobjRs)
                    Else
                        CloseRecordsetEx(GobjRs)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(GobjDbConn)
                Else
                    CloseDBConnectionEx(GobjDbConn)
                End If
            End If
        Catch GENEx As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetReportDetailsforCopy")
            CloseAfterError(GobjRs, GobjDbConn, blnRs, blnCn)
        End Try
    End Sub

    Private Sub CloseAfterError(ByRef objRs As Object, ByRef objConn As Object, ByVal blnRs As Boolean, ByVal blnCn As Boolean)
        Try
            If blnRs = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseRecordset(objRs)
                Else
                    CloseRecordsetEx(objRs)
                End If
            End If
        Catch
        End Try
        Try
            If blnCn = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(objConn)
                Else
                    CloseDBConnectionEx(objConn)
                End If
            End If
        Catch
        End Try
    End Sub


#End Region

End Module
End Namespace
