Imports Microsoft.Win32
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports VB = Microsoft.VisualBasic
Imports NTFSSecurityManagementSuiteCommon.mGlob
Imports Pelvera.NTFSAuditor.Collector
Imports NTFSSecurityManagementSuiteCommon


Partial Public Class Reports

    Dim DatabaseRef As DataHandler

    Private Sub GetFolderOptionsForSharedFolder(strConnectionString As String, strFolderID As String, ByRef blnExcludeInheritance As Boolean, ByRef blnIncludeSubFolders As Boolean)

        On Error GoTo err_trap

        Dim objFldConnection As Object = Nothing
        Dim objFldRst As Object = Nothing
        Dim strSql As String = String.Empty

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

            If OpenConnection(objFldConnection, strConnectionString) = True Then

                strSql = "SELECT * FROM [tblFolderPermReportLevelOptions] WHERE [ReportID] = " & Quotes(strFolderID)

                If OpenRecordSet(objFldRst, strSql, objFldConnection, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly, CursorLocationEnum.adUseServer) = True Then

                    If Not objFldRst.EOF Then

                        blnExcludeInheritance = IIf(objFldRst("ExcludeInheritance").Value = "Y", True, False)
                        blnIncludeSubFolders = IIf(objFldRst("Include Sub-Folders").Value = "Y", True, False)

                    End If

                    Call CloseRecordset(objFldRst, True)

                End If

                Call CloseConnection(objFldConnection)

            End If

        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

            If OpenDBConnectionEx(objFldConnection, strConnectionString) = True Then

                strSql = "SELECT * FROM [" & ADConnectionManager.GetSQLTablesName() & DatabaseRef.Gstr_TableTimeStamp & "tblFolderPermReportLevelOptions" & "]  WHERE [ReportID] = " & Quotes(strFolderID)

                If OpenRecordsetEx(objFldConnection, objFldRst, strSql) = True Then

                    If Not objFldRst.EOF Then

                        blnExcludeInheritance = IIf(objFldRst("ExcludeInheritance").Value = "Y", True, False)
                        blnIncludeSubFolders = IIf(objFldRst("Include Sub-Folders").Value = "Y", True, False)

                    End If

                    Call CloseRecordsetEx(objFldRst)

                End If

                Call CloseDBConnectionEx(objFldConnection)

            End If

        End If


err_trap:

        If Err.Number <> 0 Then
            Call WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Auditor-modglob", "GetFolderOptionsForSharedFolder")
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            If Not objFldRst Is Nothing Then
                If objFldRst.State Then objFldRst.Close()
            End If
            If Not objFldConnection Is Nothing Then
                If objFldConnection.State Then objFldConnection.Close()
            End If

            objFldConnection = Nothing
            objFldRst = Nothing
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            Call CloseRecordsetEx(objFldRst)
            Call CloseDBConnectionEx(objFldConnection)
        End If

    End Sub

    Private Sub GetCompareFolderLevels(ByRef objFolderPath As Object, ByVal strConnectionString As String, ByVal strReportID As String, ByRef blnCompareByLevels As Boolean, ByRef blnCompareOnlyByDate As Boolean, ByRef blnCompareOnly As Boolean,
                                       ByRef blnCompareLeafesOnly As Boolean, ByRef intCompareSubFolderLevels As Short, ByRef strSuffixValue As String, ByRef strDomainName As String)

        Dim objDefaultCon As Object = Nothing
        Dim objDefaultRst As Object = Nothing

        Dim strSql As String = String.Empty

        Try

            blnCompareByLevels = False
            blnCompareOnly = False
            blnCompareOnlyByDate = False
            blnCompareLeafesOnly = False
            intCompareSubFolderLevels = 0
            strSuffixValue = String.Empty

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                objDefaultCon = CreateObject("ADODB.Connection")

                objDefaultCon.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strConnectionString)

                If objDefaultCon.State Then

                    objDefaultRst = CreateObject("ADODB.Recordset")

                    strSql = String.Empty

                    strSql = "SELECT * FROM [tblCompareFolderLevels] WHERE [Folder Path] = " & Quotes(objFolderPath)

                    objDefaultRst.Open(strSql, objDefaultCon, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly)

                    If objDefaultRst.State Then
                        If Not objDefaultRst.EOF Then

                            blnCompareByLevels = objDefaultRst("Compare Upto").Value
                            blnCompareOnlyByDate = objDefaultRst("Compare OnlyOn").Value
                            blnCompareOnly = objDefaultRst("Compare After").Value
                            blnCompareLeafesOnly = objDefaultRst("Compare LeafNodes").Value

                            intCompareSubFolderLevels = objDefaultRst("Sub-Folder Levels").Value

                            strSuffixValue = objDefaultRst("Suffix Value").Value
                            strDomainName = objDefaultRst("Domain Name").Value

                        End If

                        objDefaultRst.Close()

                    End If

                    objDefaultCon.Close

                End If

            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

                Call OpenDBConnectionEx(objDefaultCon, strConnectionString)

                If objDefaultCon.State Then

                    strSql = String.Empty

                    strSql = "SELECT * FROM [" & ADConnectionManager.GetSQLTablesName() & DatabaseRef.Gstr_TableTimeStamp & "tblCompareFolderLevels" & "]" & " WHERE [Folder Path] = " & Quotes(objFolderPath)

                    Call OpenRecordsetEx(objDefaultCon, objDefaultRst, strSql)

                    If objDefaultRst.State Then
                        If Not objDefaultRst.EOF Then

                            blnCompareByLevels = objDefaultRst("Compare Upto").Value
                            blnCompareOnlyByDate = objDefaultRst("Compare OnlyOn").Value
                            blnCompareOnly = objDefaultRst("Compare After").Value
                            blnCompareLeafesOnly = objDefaultRst("Compare LeafNodes").Value

                            intCompareSubFolderLevels = objDefaultRst("Sub-Folder Levels").Value

                            strSuffixValue = objDefaultRst("Suffix Value").Value
                            strDomainName = objDefaultRst("Domain Name").Value

                        End If

                        objDefaultRst.Close()
                    End If

                    objDefaultCon.Close()

                End If

            End If

        Catch ex As Exception

            If Not objDefaultRst Is Nothing Then
                If objDefaultRst.State Then objDefaultRst.Close()
            End If
            If Not objDefaultCon Is Nothing Then
                If objDefaultCon.State Then objDefaultCon.Close()
            End If

            objDefaultCon = Nothing
            objDefaultRst = Nothing

            Call WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Auditor-modglob", "GetFolderOptionsForSharedFolder")

        End Try

    End Sub

End Class
