Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports NTFSSecurityManagementSuiteCommon

Partial Public Class Reports

    Private Function GetSelectedSharedFolders(ByRef reportID As String, Optional columnName As String = "[Folder Path]") As String
        On Error GoTo ErrorHandler

        Dim oADOCon As Object
        Dim oADORst As Object = Nothing
        oADOCon = Nothing
        Dim strFolderPath As String
        Dim result As String = ""
        strFolderPath = ""
        oADORst = CreateObject("ADODB.Recordset")
        oADOCon = CreateObject("ADODB.Connection")
        strFolderPath = Nothing
        oADOCon.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & m_objDataHandler.DbName("Reports"))
        oADORst.Open("Select [Folder Path] from tblSharedFoldersList where [ReportID] = " & Quotes(reportID), oADOCon, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly)
        Do While Not oADORst.EOF
            result = result & IIf(result = "", "", " or ") & "(" & columnName & " like " & Quotes("%" & oADORst("folder path").Value & "%") & ")"
            oADORst.MoveNext()
        Loop
        If result <> "" Then
            strFolderPath = "(" & result & ")"
        End If
ExitFunction:
        GetSelectedSharedFolders = strFolderPath
        If Not oADORst Is Nothing Then CloseRecordset(oADORst, True)
        If Not oADOCon Is Nothing Then CloseConnection(oADOCon)
        Exit Function
ErrorHandler:
        WriteToLog(Err.Number, Err.Description, "Reports", "GetSelectedSharedFolders")
        strFolderPath = Nothing
        Resume ExitFunction
    End Function

    Private Sub GetFolderOptionsForSharedFolder(ByRef folderPath As Object, ByVal dbPath As String, ByVal reportID As String, ByRef includeSubFolders As Boolean, ByRef folderLevel As Short, ByRef domainName As String)
        Dim oADOCon As Object = Nothing
        Dim oADORst As Object = Nothing
        Dim strSQL As String

        Dim strPath As String = String.Empty

        Try
            includeSubFolders = False
            folderLevel = 0

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                oADOCon = CreateObject("ADODB.Connection")
                oADOCon.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & dbPath)
                If oADOCon.State Then
                    oADORst = CreateObject("ADODB.Recordset")
                    strSQL = String.Empty
                    If IsSearchReport = True Then
                        strSQL = "SELECT * FROM [tblSharedFoldersList]" & " " & "WHERE" & " " & "[Folder Path]" & " " & "=" & " " & Quotes(folderPath) & " " & "AND [TaskName] = " & Quotes(reportID)
                    Else
                        strSQL = "SELECT * FROM [tblSharedFoldersList]" & " " & "WHERE" & " " & "[Folder Path]" & " " & "=" & " " & Quotes(folderPath) & " " & "AND [ReportID] = " & Quotes(reportID)
                    End If
                    oADORst.Open(strSQL, oADOCon, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly)
                    If oADORst.State Then
                        If Not oADORst.EOF Then
                            includeSubFolders = oADORst("Include subFolders").Value
                            folderLevel = oADORst("Folder Level").Value
                            domainName = oADORst("DomainName").Value
                        End If
                        oADORst.Close()
                    End If
                    oADOCon.Close()
                End If
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                OpenDBConnectionEx(oADOCon, dbPath)
                If oADOCon.State Then
                    strSQL = String.Empty
                    If IsSearchReport = True Then
                        strSQL = "SELECT * FROM [" & m_objDataHandler.Gstr_TableTimeStamp & "tblSharedFoldersList]" & " " & "WHERE" & " " & "[Folder Path]" & " " & "=" & " " & Quotes(folderPath) & " " & "AND [TaskName] = " & Quotes(reportID)
                    Else
                        strSQL = "SELECT * FROM [" & m_objDataHandler.Gstr_TableTimeStamp & "tblSharedFoldersList]" & " " & "WHERE" & " " & "[Folder Path]" & " " & "=" & " " & Quotes(folderPath) & " " & "AND [ReportID] = " & Quotes(reportID)

                    End If

                    OpenRecordsetEx(oADOCon, oADORst, strSQL)
                    If oADORst.State Then
                        If Not oADORst.EOF Then
                            includeSubFolders = oADORst("Include subFolders").Value
                            folderLevel = oADORst("Folder Level").Value
                            domainName = oADORst("DomainName").Value
                        End If
                        oADORst.Close()
                    End If
                    oADOCon.Close()
                End If
            End If

        Catch ex As Exception
            If Not oADORst Is Nothing Then
                'Ensure that all the opened objects are closed
                If oADORst.State Then oADORst.Close()
            End If
            If Not oADOCon Is Nothing Then
                If oADOCon.State Then oADOCon.Close()
            End If
            oADOCon = Nothing
            oADORst = Nothing
            WriteToLog(Err.Number, Err.Description, "NTFSManager-Manager-modglob", "GetFolderOptionsForSharedFolder")
        End Try
    End Sub

    Private Sub GetFolderPermOptionsForReporting(ByVal dbPath As String, ByVal reportID As String, ByRef hideIdentical As Boolean, ByRef includeFiles As Boolean, ByRef includeMembership As Boolean, ByRef includeSID As Boolean)
        On Error GoTo CleanUp
        Dim oADOCon As Object
        Dim oADORst As Object
        Dim strSQL As String

        oADOCon = Nothing
        oADORst = Nothing
        hideIdentical = False

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            If OpenConnection(oADOCon, dbPath) Then
                strSQL = String.Empty
                If IsSearchReport = True Then
                    strSQL = "SELECT * FROM [tblFolderPermReportLevelOptions]" & " " & "WHERE [TaskName] = " & Quotes(reportID)
                Else
                    strSQL = "SELECT * FROM [tblFolderPermReportLevelOptions]" & " " & "WHERE [ReportID] = " & Quotes(reportID)
                End If
                If OpenRecordSet(oADORst, strSQL, oADOCon, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly, CursorLocationEnum.adUseServer) Then
                    If Not oADORst.EOF Then
                        hideIdentical = IIf(oADORst("Hide Identical Permissions").Value = "Y", True, False)
                        includeMembership = IIf(oADORst("Include Membership").Value = "Y", True, False)
                        includeSID = IIf(oADORst("Include SID").Value = "Y", True, False)
                        If IsSearchReport = True Then
                            includeFiles = IIf(oADORst("Include Files").Value = "Y", True, False)
                        End If
                    End If
                    CloseRecordset(oADORst, True)
                End If
                CloseConnection(oADOCon)
            End If
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            Dim strstuff As String
            If OpenDBConnectionEx(oADOCon, dbPath) Then
                strstuff = String.Empty
                If IsSearchReport = True Then
                    strstuff = "SELECT * FROM [" & m_objDataHandler.Gstr_TableTimeStamp & "tblFolderPermReportLevelOptions] " & " " & "WHERE [TaskName] = " & Quotes(reportID)
                Else
                    strstuff = "SELECT * FROM [" & m_objDataHandler.Gstr_TableTimeStamp & "tblFolderPermReportLevelOptions] " & " " & "WHERE [ReportID] = " & Quotes(reportID)
                End If
                If OpenRecordsetEx(oADOCon, oADORst, strstuff) Then
                    If Not oADORst.EOF Then
                        hideIdentical = IIf(oADORst("Hide Identical Permissions").Value = "Y", True, False)
                        If IsSearchReport = True Then
                            includeFiles = IIf(oADORst("Include Files").Value = "Y", True, False)
                        Else
                            includeMembership = IIf(oADORst("Include Membership").Value = "Y", True, False)
                            includeSID = IIf(oADORst("Include SID").Value = "Y", True, False)
                        End If

                    End If
                    CloseRecordsetEx(oADORst)
                End If
                CloseDBConnectionEx(oADOCon)
            End If
        End If
CleanUp:
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            'Ensure that all the opened objects are closed
            If Not oADORst Is Nothing Then
                If oADORst.State Then oADORst.Close()
            End If
            If Not oADOCon Is Nothing Then
                If oADOCon.State Then oADOCon.Close()
            End If
            oADOCon = Nothing
            oADORst = Nothing
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            CloseRecordsetEx(oADORst)
            CloseDBConnectionEx(oADOCon)
        End If
    End Sub

    Private Sub SetFolderPermissionReportStatus(ByRef folderPath As String, ByRef strReportName As String, ByRef dbPath As String, ByRef reportStatus As String, ByRef windowHandle As String, ByVal reportDate As String)
        On Error GoTo ErrorHandler
        Dim oADOCon As Object
        Dim strValue As String
        Dim sqlCmd As SqlCommand
        Dim vbConnection As SqlConnection = New SqlConnection

        oADOCon = CreateObject("ADODB.Connection")
        strValue = strReportName
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            If OpenConnection(oADOCon, dbPath) Then
                oADOCon.Execute("insert into tblstatus ([Folder Path], [ReportName], [ReportStatus],[CurrentWindowHandle],[ReportDate])  values(" & Quotes(folderPath) & "," & Quotes(strReportName) & "," & Quotes(reportStatus) & "," & Quotes(windowHandle) & "," & Quotes(reportDate) & ")", , adExecuteNoRecords)
                CloseConnection(oADOCon)
            End If
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            If OpenDBConnectionEx(oADOCon, dbPath) Then
                oADOCon.Execute("insert into [" & m_objDataHandler.Gstr_TableTimeStamp & "tblstatus] ([Folder Path], [ReportName], [ReportStatus],[CurrentWindowHandle],[ReportDate])  values(" & Quotes(folderPath) & "," & Quotes(strReportName) & "," & Quotes(reportStatus) & "," & Quotes(windowHandle) & "," & Quotes(reportDate) & ")", , adExecuteNoRecords)
                CloseDBConnectionEx(oADOCon)
            End If
        End If

Err_Handle:
        If Not oADOCon Is Nothing Then
            CloseConnection(oADOCon)
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            sqlCmd = Nothing
            CloseDBConnectionEx(vbConnection)
        End If
        Exit Sub
ErrorHandler:
        WriteToLog(Err.Number, Err.Description, "Reports", "SetFolderPermissionReportStatus")
        Resume Err_Handle
    End Sub

End Class
