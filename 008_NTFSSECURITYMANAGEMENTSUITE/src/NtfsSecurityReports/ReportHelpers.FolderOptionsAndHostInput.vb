Imports NTFSSecurityManagementSuiteCommon
Namespace NtfsSecurityReports
Partial Module ReportHelpers

    Public Sub GetFolderOptionsForSharedFolder(ByRef varSharedFolder As Object, ByVal _
strDBFullPath As String, ByVal strReportID As String, ByRef _
blnIncludeSubFolderOption As Boolean, ByRef iSubFolderLevelOption As _
Short, ByVal strResName As String)

        Dim objConn As Object = Nothing
        Dim objRs As Object = Nothing
        Dim strQry As String = String.Empty
        Try
            blnIncludeSubFolderOption = False
            iSubFolderLevelOption = Nothing
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objConn = CreateObject("ADODB.Connection")
                objConn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & _
                             strDBFullPath)
                If objConn.State Then
                    objRs = CreateObject("ADODB.Recordset")
                    objRs.Open(("SELECT * FROM [tblSharedFoldersList] WHERE [Folder Path] = " &
                                Quotes(varSharedFolder)) + " AND [ReportID] = " & Quotes(strReportID), _
                               objConn, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)
                    If objRs.State Then
                        If Not objRs.EOF Then
                            blnIncludeSubFolderOption = objRs.Fields("Include subFolders").Value
                            iSubFolderLevelOption = objRs.Fields("Folder Level").Value
                        End If
                        objRs.Close()
                    End If
                    objConn.Close()
                End If
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                strQry = "SELECT * FROM [" & ADConnectionManager.GetSQLTablesName & strResName & _
                "tblSharedFoldersList] WHERE [Folder Path] = " & Quotes(varSharedFolder) & _
                " AND [ReportID] = " & Quotes(strReportID)
                If OpenDBConnectionEx(objConn, strDBFullPath) Then
                    If mGlob.OpenRecordsetEx(objConn, objRs, strQry) Then
                        If Not objRs.EOF Then
                            blnIncludeSubFolderOption = objRs.Fields("Include subFolders").Value
                            iSubFolderLevelOption = objRs.Fields("Folder Level").Value
                        End If
                        CloseRecordsetEx(objRs)
                    End If
                    CloseDBConnectionEx(objConn)
                End If
            End If
        Catch ex As Exception
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                If objRs IsNot Nothing Then
                    If objRs.State Then
                        objRs.Close()
                    End If
                End If
                If objConn IsNot Nothing Then
                    If objConn.State Then
                        objConn.Close()
                    End If
                End If
                objConn = Nothing
                objRs = Nothing
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                CloseRecordsetEx(objRs)
                CloseDBConnectionEx(objConn)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetFolderOptionsForSharedFolder")
        End Try
    End Sub

    Public Function GetFolderOptionsForSharedFolder_org(ByRef varSharedFolder As _
Object, ByVal strDBFullPath As String, ByVal strReportID As String, ByRef _
blnIncludeSubFolderOption As Boolean, ByRef iSubFolderLevelOption As Short) As Object

        On Error GoTo L0
        Dim objConn As Object = Nothing, objRs As Object = Nothing

        blnIncludeSubFolderOption = False
        iSubFolderLevelOption = Nothing

        objConn = CreateObject("ADODB.Connection")
        objConn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strDBFullPath)
        If objConn.State Then
            objRs = CreateObject("ADODB.Recordset")
            objRs.Open(("SELECT * FROM [tblSharedFoldersList] WHERE [Folder Path] = " & _
            Quotes(varSharedFolder)) + " AND [ReportID] = " & Quotes(strReportID), _
            objConn, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)
            If objRs.State Then
                If Not objRs.EOF Then
                    blnIncludeSubFolderOption = objRs.Fields("Include subFolders").Value
                    iSubFolderLevelOption = objRs.Fields("Folder Level").Value
                End If
                objRs.Close()
            End If
            objConn.Close()
        End If
L0:
        If Err.Number <> 0 Then mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetFolderOptionsForSharedFolder_org")
        If objRs IsNot Nothing Then
            If objRs.State Then objRs.Close()
        End If
        If objConn IsNot Nothing Then
            If objConn.State Then objConn.Close()
        End If
        objConn = Nothing : objRs = Nothing
        Return ""

    End Function

    Public Function GetComparisonReportHostInputOption(ByVal strReportName As String, _
ByRef strProfileName As String, ByRef ProfileType As NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileTypeEnum) As Object

        On Error GoTo L1
        Dim blnSuccess As Boolean = False, objConn As Object = Nothing, objRs As Object = Nothing
        blnSuccess = False

        strProfileName = Nothing
        ProfileType = NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileTypeEnum.spTypeUnknown
        Dim strDBFullPath As String = Nothing
        Dim strSQLTableResName As String = String.Empty
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            strDBFullPath = StartupModule.GObj_DataHandler.DbName("Comparison")
        Else
            strDBFullPath = StartupModule.GObj_DataHandler.SingleSQLDbName("Comparison")
            strSQLTableResName = StartupModule.GObj_DataHandler.GetTableResName("Comparison")
        End If
        Dim strTableName As String = "[" & ADConnectionManager.GetSQLTablesName & strSQLTableResName & _
        "tblReportHostInputSettings]"
        Dim strWhereClause As String = " WHERE [Report Name] = " & Quotes(strReportName)
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            objConn = CreateObject("ADODB.Connection")
            blnSuccess = OpenConnection(objConn, strDBFullPath)
        Else
            blnSuccess = OpenDBConnectionEx(objConn, strDBFullPath)
        End If

        Dim HostInputOption As Short = 0
        If blnSuccess Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objRs = CreateObject("ADODB.Recordset")
                blnSuccess = OpenRecordSet(objRs, "SELECT [Host Input Option], [Profile Name], [Profile Type] FROM " & _
                strTableName & strWhereClause, objConn, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)
            Else
                blnSuccess = mGlob.OpenRecordsetEx(objConn, objRs, "SELECT [Host Input Option], [Profile Name], [Profile Type] FROM " & _
                strTableName & strWhereClause)
            End If

            If blnSuccess Then
                If Not objRs.EOF Then
                    HostInputOption = objRs.Fields("Host Input Option").Value
                    strProfileName = objRs.Fields("Profile Name").Value
                    ProfileType = objRs.Fields("Profile Type").Value
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseRecordset(objRs, True)
                Else
                    CloseRecordsetEx(objRs)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(objConn)
            Else
                CloseDBConnectionEx(objConn)
            End If
        End If
L0:
        GetComparisonReportHostInputOption = HostInputOption
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseRecordset(objRs, True)
            CloseConnection(objConn)
        Else
            CloseRecordsetEx(objRs)
            CloseDBConnectionEx(objConn)
        End If
        Exit Function
L1:
        mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "GetPermissionReportHostInputOption")
        Resume L0

    End Function

    Public Function GetPermissionReportHostInputOption(ByVal strReportName As String, _
ByRef strProfileName As String, ByRef ProfileType As NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileTypeEnum) As Short

        On Error GoTo L1
        Dim blnSuccess As Boolean = False, objConn As Object = Nothing, objRs As Object = Nothing
        blnSuccess = False

        strProfileName = Nothing
        ProfileType = NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileTypeEnum.spTypeUnknown
        Dim strDBFullPath As String = Nothing
        Dim strSQLTableResName As String = String.Empty
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            If IsSearchReport = False Then
                strDBFullPath = StartupModule.GObj_DataHandler.DbName("Reports")
            Else
                strDBFullPath = StartupModule.GObj_DataHandler.DbName(POWER_SEARCH)
            End If
        Else
            If IsSearchReport = False Then
                strDBFullPath = StartupModule.GObj_DataHandler.SingleSQLDbName("Reports")
                strSQLTableResName = StartupModule.GObj_DataHandler.GetTableResName("Reports")
            Else
                strDBFullPath = StartupModule.GObj_DataHandler.SingleSQLDbName(POWER_SEARCH)
                strSQLTableResName = StartupModule.GObj_DataHandler.GetTableResName(POWER_SEARCH)
            End If

        End If

        Dim strTableName As String
        Dim strWhereClause As String
        If IsSearchReport = False Then
            strTableName = "[" & ADConnectionManager.GetSQLTablesName & strSQLTableResName & _
            "tblReportHostInputSettings]"
            strWhereClause = " WHERE [Report Name] = " & Quotes(strReportName)
        Else
            strTableName = "[" & ADConnectionManager.GetSQLTablesName & strSQLTableResName & _
            "tblReportHostInputSettings]"
            strWhereClause = " WHERE [TaskName] = " & Quotes(strReportName)
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            objConn = CreateObject("ADODB.Connection")
            blnSuccess = OpenConnection(objConn, strDBFullPath)
        Else
            blnSuccess = OpenDBConnectionEx(objConn, strDBFullPath)
        End If

        Dim HostInputOption As Short = 0
        If blnSuccess Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objRs = CreateObject("ADODB.Recordset")
                blnSuccess = OpenRecordSet(objRs, "SELECT [Host Input Option], [Profile Name], [Profile Type] FROM " & _
                strTableName & strWhereClause, objConn, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)
            Else
                blnSuccess = mGlob.OpenRecordsetEx(objConn, objRs, "SELECT [Host Input Option], [Profile Name], [Profile Type] FROM " & _
                strTableName & strWhereClause)
            End If
            If blnSuccess Then
                If Not objRs.EOF Then
                    HostInputOption = objRs.Fields("Host Input Option").Value
                    strProfileName = objRs.Fields("Profile Name").Value
                    ProfileType = objRs.Fields("Profile Type").Value
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseRecordset(objRs, True)
                Else
                    CloseRecordsetEx(objRs)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(objConn)
            Else
                CloseDBConnectionEx(objConn)
            End If
        End If
L0:
        GetPermissionReportHostInputOption = HostInputOption
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseRecordset(objRs, True)
            CloseConnection(objConn)
        Else
            CloseRecordsetEx(objRs)
            CloseDBConnectionEx(objConn)
        End If
        Exit Function
L1:
        mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "GetPermissionReportHostInputOption")
        Resume L0

    End Function
End Module
End Namespace
