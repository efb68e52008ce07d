Imports DocumentFormat.OpenXml.Office2010.Excel
Imports DocumentFormat.OpenXml.Office.CustomUI
Imports DocumentFormat.OpenXml.Presentation
Imports DocumentFormat.OpenXml.Office.Word
Imports Microsoft.VisualBasic.PowerPacks
Imports System.DirectoryServices
Imports System.Security.AccessControl
Imports System.Reflection
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml
Imports Pelvera.Windows.Application
Imports Pelvera.Common.Utility
Imports NTFSSecurityManagementSuiteCommon

Imports System.ServiceProcess
Imports Microsoft.Win32
Imports System.ServiceModel
Imports System.Data.SqlClient
Imports DocumentFormat.OpenXml.Drawing

Namespace NtfsSecurityReports
Partial Module ReportHelpers

    Public Sub GetManagerSelectedFolderSearchOptions(strTaskName As String, ByRef SearchStartStringlist As List(Of String), ByRef SearchEndStringlist As List(Of String))
        Dim lConnection, lRecordset As Object
        Dim lOk As Boolean
        lConnection = Nothing : lRecordset = Nothing
        lOk = False : Dim RetVal As Boolean = False

        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                lConnection = CreateObject("ADODB.Connection")
                lOk = OpenConnection(lConnection, Gobj_Manager_DataHandler.DbName(MANAGER_POWER_SEARCH))
            Else
                lOk = OpenDBConnectionEx(lConnection, Gobj_Manager_DataHandler.SingleSQLDbName(MANAGER_POWER_SEARCH))
            End If

            If lOk Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    lRecordset = CreateObject("ADODB.Recordset")
                    RetVal = OpenRecordSet(lRecordset, "Select * from [tblPowerSearchFolderSearchoption] where [TaskName]=" & Quotes(strTaskName), lConnection, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    RetVal = mGlob.OpenRecordsetEx(lConnection, lRecordset, "Select * from [ManagerPowerSearchtblPowerSearchFolderSearchoption] where [TaskName]=" & Quotes(strTaskName))
                End If

                If RetVal Then
                    If Err.Number = 0 Then
                        While Not lRecordset.Eof
                            If Not IsDBNull(lRecordset("SearchStartString").value.ToString) Then
                                Dim SearchStartString As String = lRecordset("SearchStartString").value.ToString
                                If (Not SearchStartStringlist.Contains(lRecordset("SearchStartString").value.ToString)) Then

                                    If (Not String.IsNullOrWhiteSpace(lRecordset("SearchStartString").value.ToString)) Then

                                        SearchStartStringlist.Add(lRecordset("SearchStartString").value.ToString)
                                    End If
                                End If

                            End If
                            If Not IsDBNull(lRecordset("SearchEndString").value.ToString) Then

                                Dim SearchEndString As String = lRecordset("SearchEndString").value.ToString
                                If (Not SearchEndStringlist.Contains(lRecordset("SearchEndString").value.ToString)) Then
                                    If (Not String.IsNullOrWhiteSpace(lRecordset("SearchEndString").value.ToString)) Then

                                        SearchEndStringlist.Add(lRecordset("SearchEndString").value.ToString)
                                    End If
                                End If

                            End If
                            lRecordset.Movenext()
                        End While

                    End If

                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(lRecordset, True)
                    Else
                        CloseRecordsetEx(lRecordset)
                    End If

                End If

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(lConnection)
                Else
                    CloseDBConnectionEx(lConnection)
                End If

            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetManagerSelectedFolderSearchOptions")
        End Try
    End Sub


    Public Sub GetManagerSelectedCommonPermissions(strTaskName As String, ByRef lstSelectedAllowPerm As List(Of String))
        Dim lConnection, lRecordset As Object
        Dim lOk As Boolean
        lConnection = Nothing : lRecordset = Nothing
        lOk = False : Dim RetVal As Boolean = False

        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                lConnection = CreateObject("ADODB.Connection")
                lOk = OpenConnection(lConnection, Gobj_Manager_DataHandler.DbName(MANAGER_POWER_SEARCH))
            Else
                lOk = OpenDBConnectionEx(lConnection, Gobj_Manager_DataHandler.SingleSQLDbName(MANAGER_POWER_SEARCH))
            End If

            If lOk Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    lRecordset = CreateObject("ADODB.Recordset")
                    RetVal = OpenRecordSet(lRecordset, "Select * from [tblSelectedCommonPermissions] where [TaskName]=" & Quotes(strTaskName), lConnection, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    RetVal = mGlob.OpenRecordsetEx(lConnection, lRecordset, "Select * from [" & ADConnectionManager.GetSQLTablesName & Gobj_Manager_DataHandler.GetTableResName(MANAGER_POWER_SEARCH) & "tblSelectedCommonPermissions] where  [TaskName]=" & Quotes(strTaskName))
                End If

                If RetVal Then
                    While Not lRecordset.Eof
                        If Not IsDBNull(lRecordset("Type").value.ToString) Then
                            Dim sType As String = lRecordset("Type").value.ToString


                            If (Not lstSelectedAllowPerm.Contains(lRecordset("Name").value.ToString)) Then

                                lstSelectedAllowPerm.Add(lRecordset("Name").value.ToString)
                            End If
                        End If
                        lRecordset.Movenext()
                    End While

                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(lRecordset, True)
                    Else
                        CloseRecordsetEx(lRecordset)
                    End If

                End If

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(lConnection)
                Else
                    CloseDBConnectionEx(lConnection)
                End If

            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetManagerSelectedCommonPermissions")
        End Try
    End Sub


    Public Sub GetSelectedCommonPermissions(strTaskName As String, ByRef lstSelectedAllowPerm As List(Of String))
        Dim lConnection, lRecordset As Object
        Dim lOk As Boolean
        lConnection = Nothing : lRecordset = Nothing
        lOk = False : Dim RetVal As Boolean = False

        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                lConnection = CreateObject("ADODB.Connection")
                lOk = OpenConnection(lConnection, GObj_DataHandler.DbName(POWER_SEARCH))
            Else
                lOk = OpenDBConnectionEx(lConnection, GObj_DataHandler.SingleSQLDbName(POWER_SEARCH))
            End If

            If lOk Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    lRecordset = CreateObject("ADODB.Recordset")
                    RetVal = OpenRecordSet(lRecordset, "Select * from [tblSelectedCommonPermissions] where [TaskName]=" & Quotes(strTaskName), lConnection, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    RetVal = mGlob.OpenRecordsetEx(lConnection, lRecordset, "Select * from [" & ADConnectionManager.GetSQLTablesName & GObj_DataHandler.GetTableResName(POWER_SEARCH) & "tblSelectedCommonPermissions] where  [TaskName]=" & Quotes(strTaskName))
                End If

                If RetVal Then
                    While Not lRecordset.Eof
                        If Not IsDBNull(lRecordset("Type").value.ToString) Then
                            Dim sType As String = lRecordset("Type").value.ToString


                            If (Not lstSelectedAllowPerm.Contains(lRecordset("Name").value.ToString)) Then

                                lstSelectedAllowPerm.Add(lRecordset("Name").value.ToString)
                            End If
                        End If
                        lRecordset.Movenext()
                    End While

                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(lRecordset, True)
                    Else
                        CloseRecordsetEx(lRecordset)
                    End If

                End If

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(lConnection)
                Else
                    CloseDBConnectionEx(lConnection)
                End If

            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetSelectedCommonPermissions")
        End Try
    End Sub


    Public Sub GetManagerSelectedBasicPermissions(strTaskName As String, ByRef lstSelectedAllowPerm As List(Of String))
        Dim lConnection, lRecordset As Object
        Dim lOk As Boolean
        lConnection = Nothing : lRecordset = Nothing
        lOk = False : Dim RetVal As Boolean = False

        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                lConnection = CreateObject("ADODB.Connection")
                lOk = OpenConnection(lConnection, Gobj_Manager_DataHandler.DbName(MANAGER_POWER_SEARCH))
            Else
                lOk = OpenDBConnectionEx(lConnection, Gobj_Manager_DataHandler.SingleSQLDbName(MANAGER_POWER_SEARCH))
            End If

            If lOk Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    lRecordset = CreateObject("ADODB.Recordset")
                    RetVal = OpenRecordSet(lRecordset, "Select * from [tblSelectedBasicPermissions] where [TaskName]=" & Quotes(strTaskName), lConnection, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    RetVal = mGlob.OpenRecordsetEx(lConnection, lRecordset, "Select * from [" & ADConnectionManager.GetSQLTablesName & Gobj_Manager_DataHandler.GetTableResName(MANAGER_POWER_SEARCH) & "tblSelectedBasicPermissions] where  [TaskName]=" & Quotes(strTaskName))
                End If

                If RetVal Then
                    While Not lRecordset.Eof
                        If Not IsDBNull(lRecordset("Type").value.ToString) Then
                            Dim sType As String = lRecordset("Type").value.ToString


                            If (Not lstSelectedAllowPerm.Contains(lRecordset("Name").value.ToString)) Then

                                lstSelectedAllowPerm.Add(lRecordset("Name").value.ToString)
                            End If
                        End If
                        lRecordset.Movenext()
                    End While

                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(lRecordset, True)
                    Else
                        CloseRecordsetEx(lRecordset)
                    End If

                End If

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(lConnection)
                Else
                    CloseDBConnectionEx(lConnection)
                End If

            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetManagerSelectedBasicPermissions")
        End Try
    End Sub


    Public Sub GetSelectedBasicPermissions(strTaskName As String, ByRef lstSelectedAllowPerm As List(Of String))
        Dim lConnection, lRecordset As Object
        Dim lOk As Boolean
        lConnection = Nothing : lRecordset = Nothing
        lOk = False : Dim RetVal As Boolean = False

        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                lConnection = CreateObject("ADODB.Connection")
                lOk = OpenConnection(lConnection, GObj_DataHandler.DbName(POWER_SEARCH))
            Else
                lOk = OpenDBConnectionEx(lConnection, GObj_DataHandler.SingleSQLDbName(POWER_SEARCH))
            End If

            If lOk Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    lRecordset = CreateObject("ADODB.Recordset")
                    RetVal = OpenRecordSet(lRecordset, "Select * from [tblSelectedBasicPermissions] where [TaskName]=" & Quotes(strTaskName), lConnection, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    RetVal = mGlob.OpenRecordsetEx(lConnection, lRecordset, "Select * from [" & ADConnectionManager.GetSQLTablesName & GObj_DataHandler.GetTableResName(POWER_SEARCH) & "tblSelectedBasicPermissions] where  [TaskName]=" & Quotes(strTaskName))
                End If

                If RetVal Then
                    While Not lRecordset.Eof
                        If Not IsDBNull(lRecordset("Type").value.ToString) Then
                            Dim sType As String = lRecordset("Type").value.ToString


                            If (Not lstSelectedAllowPerm.Contains(lRecordset("Name").value.ToString)) Then

                                lstSelectedAllowPerm.Add(lRecordset("Name").value.ToString)
                            End If
                        End If
                        lRecordset.Movenext()
                    End While

                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(lRecordset, True)
                    Else
                        CloseRecordsetEx(lRecordset)
                    End If

                End If

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(lConnection)
                Else
                    CloseDBConnectionEx(lConnection)
                End If

            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetSelectedBasicPermissions")
        End Try
    End Sub

End Module
End Namespace
