Option Strict Off
Option Explicit On
Imports NTFSSecurityManagementSuiteCommon

Namespace NtfsSecurityReports
Partial Module ReportHelpers

    Public Sub LoadAllAccountsListToListView_test(ByRef objListView As ListView, ByRef strServerName As String, ByRef strFilter As String, ByRef strDBName As String)
        On Error Resume Next

        Dim objAccountsTable As Object
        Dim objConAccountsTable As Object
        objAccountsTable = Nothing
        objConAccountsTable = Nothing

        Dim listItem As ListViewItem
        Dim strQuery As String

        If ISEmpty(strFilter) Then
            strQuery = "Select * from [tblAllAccounts] where [ServerName] = " & Quotes("\\" & strServerName)
        Else
            strQuery = "Select * from [tblAllAccounts] where [ServerName] = " & Quotes("\\" & strServerName) & " And [Account Type] in (" & strFilter & ") order by [Account Name]"
        End If

        objConAccountsTable = CreateObject("ADODB.Connection")

        objListView.Items.Clear()
        objListView.BeginUpdate()

        If OpenConnection(objConAccountsTable, strDBName) Then
            objAccountsTable = CreateObject("ADODB.Recordset")
            If OpenRecordSet(objAccountsTable, strQuery, objConAccountsTable, CursorTypes.adOpenForwardOnly, LockTypes.adLockPessimistic) Then
                Do While Not objAccountsTable.EOF
                    listItem = objListView.Items.Add(LCase(objAccountsTable("Account Name").Value), objAccountsTable("Account Name").Value, "")
                    If listItem.SubItems.Count > 1 Then
                        listItem.SubItems(1).Text = objAccountsTable("Account Type").Value
                    Else
                        listItem.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, objAccountsTable("Account Type").Value))
                    End If
                    Err.Clear()
                    objAccountsTable.MoveNext()
                Loop
                CloseRecordset(objAccountsTable, True)
            End If
            CloseConnection(objConAccountsTable)
        End If

        objListView.EndUpdate()

    End Sub

    Public Sub LoadAllAccountsListToListView(ByRef objgrdview As DataGridView, ByRef strServerName As String, ByRef strFilter As String, ByRef strDBName As String)
        On Error Resume Next

        Dim OleDBAdapter As System.Data.OleDb.OleDbDataAdapter
        Dim OleDBConn As System.Data.OleDb.OleDbConnection
        Dim SQLConn As SqlClient.SqlConnection
        Dim DataSet As DataSet
        Dim SQLadapter As SqlClient.SqlDataAdapter
        Dim strQuery As String = String.Empty

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            If ISEmpty(strFilter) Then
                strQuery = "Select [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName] = " & Quotes("\\" & strServerName)
            Else
                strQuery = "Select [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName] = " & Quotes("\\" & strServerName) & " And [Account Type] in (" & strFilter & ") order by [Account Name]"
            End If
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            If ISEmpty(strFilter) Then
                strQuery = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "]." & "dbo.[" & ADConnectionManager.GetSQLTablesName() & "EnumerationtblAllAccounts] where [ServerName] = " & Quotes("\\" & strServerName)
            Else
                strQuery = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "]." & "dbo.[" & ADConnectionManager.GetSQLTablesName() & "EnumerationtblAllAccounts] where [ServerName] = " & Quotes("\\" & strServerName) & " And [Account Type] in (" & strFilter & ") order by [Account Name]"
            End If
        End If
        OleDBConn = Nothing
        OleDBAdapter = Nothing
        SQLConn = Nothing
        objgrdview.DataSource = Nothing
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            If OpenOLEDBConnection(OleDBConn, strDBName) Then

                OleDBAdapter = New System.Data.OleDb.OleDbDataAdapter(strQuery, OleDBConn)
                DataSet = New DataSet()
                OleDBAdapter.Fill(DataSet, "ResultTable")
                objgrdview.DataSource = DataSet.Tables("ResultTable")
            End If
            CloseOLEDBConnection(OleDBConn)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

            If OpenSQLConnection(SQLConn, "") Then
                SQLadapter = New SqlClient.SqlDataAdapter(strQuery, SQLConn)
                DataSet = New DataSet()
                SQLadapter.Fill(DataSet, "ResultTable")
                objgrdview.DataSource = DataSet.Tables("ResultTable")
                SQLadapter = Nothing
            End If
            CloseSQLConnection(SQLConn, False)
        End If
    End Sub


    Public Sub LoadAllAccountsListToListViewtt(ByRef objgrdview As DataGridView, ByRef strServerName As String, ByRef strFilter As String, ByRef strDBName As String)
        On Error Resume Next

        Dim OleDBAdapter As System.Data.OleDb.OleDbDataAdapter
        Dim OleDBConn As System.Data.OleDb.OleDbConnection
        Dim DataSet As DataSet
        Dim strQuery As String


        If ISEmpty(strFilter) Then
            strQuery = "Select distinct [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName] = " & Quotes("\\" & strServerName)
        Else
            strQuery = "Select distinct [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName] = " & Quotes("\\" & strServerName) & " And [Account Type] in (" & strFilter & ") order by [Account Name]"
        End If

        OleDBConn = Nothing
        OleDBAdapter = Nothing
        objgrdview.DataSource = Nothing

        If OpenOLEDBConnection(OleDBConn, strDBName) Then

            OleDBAdapter = New System.Data.OleDb.OleDbDataAdapter(strQuery, OleDBConn)
            DataSet = New DataSet()
            OleDBAdapter.Fill(DataSet, "ResultTable")
            objgrdview.DataSource = DataSet.Tables("ResultTable")
        End If

        CloseOLEDBConnection(OleDBConn)

    End Sub

    Public Sub SaveAccountsList(ByRef objListView As ListView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strHostName As String, ByVal strDBName As String, ByVal strResName As String)
        Dim objAccountsListTable As Object
        Dim objConAccountsListTable As Object
        Dim lngCounter As Short
        objAccountsListTable = Nothing
        objConAccountsListTable = Nothing

        Dim blnRetVal As Boolean
        blnRetVal = False
        Dim blnInitTable As Boolean
        blnInitTable = False

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            DeleteTableRows("tblAccountsList", strDBName, ("[ReportID] = " & Quotes(strReportID)))
            objConAccountsListTable = CreateObject("ADODB.Connection")
            blnRetVal = OpenConnection(objConAccountsListTable, strDBName)
        Else
            ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName() & strResName & "tblAccountsList]", strDBName, ("[ReportID] = " & Quotes(strReportID)))
            blnRetVal = OpenDBConnectionEx(objConAccountsListTable, strDBName)
        End If

        If blnRetVal Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objAccountsListTable = CreateObject("ADODB.Recordset")
                blnInitTable = OpenRecordSet(objAccountsListTable, "Select * from [tblAccountsList] where 1=2", objConAccountsListTable, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
            Else
                blnInitTable = mGlob.OpenRecordsetEx(objConAccountsListTable, objAccountsListTable, "Select * from [" & ADConnectionManager.GetSQLTablesName() & strResName & "tblAccountsList] where 1=2")
            End If

            If blnInitTable Then
                For lngCounter = 0 To objListView.Items.Count - 1
                    objAccountsListTable.AddNew()
                    If Not ISEmpty(Trim(strTaskName)) Then objAccountsListTable("TaskName").Value = strTaskName
                    objAccountsListTable("ServerName").Value = strHostName
                    objAccountsListTable("Account Name").Value = objListView.Items(lngCounter).Text
                    objAccountsListTable("ReportID").Value = strReportID

                    objAccountsListTable.Update()
                Next

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseRecordset(objAccountsListTable, True)
                Else
                    CloseRecordsetEx(objAccountsListTable)
                End If
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(objConAccountsListTable)
            Else
                CloseDBConnectionEx(objConAccountsListTable)
            End If
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseRecordset(objAccountsListTable, True)
        Else
            CloseRecordsetEx(objAccountsListTable)
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseConnection(objConAccountsListTable)
        Else
            CloseDBConnectionEx(objConAccountsListTable)
        End If

    End Sub
    Public Sub SaveAccountsListBR(ByRef objListView As DataGridView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strHostName As String, ByVal strDBName As String, ByVal strResName As String)
        Dim objAccountsListTable As Object
        Dim objConAccountsListTable As Object
        Dim lngCounter As Short
        objAccountsListTable = Nothing
        objConAccountsListTable = Nothing

        Dim blnRetVal As Boolean
        blnRetVal = False
        Dim blnInitTable As Boolean
        blnInitTable = False

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            DeleteTableRows("tblAccountsList", strDBName, ("[ReportID] = " & Quotes(strReportID)))
            objConAccountsListTable = CreateObject("ADODB.Connection")
            blnRetVal = OpenConnection(objConAccountsListTable, strDBName)
        Else
            ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName() & strResName & "tblAccountsList]", strDBName, ("[ReportID] = " & Quotes(strReportID)))
            blnRetVal = OpenDBConnectionEx(objConAccountsListTable, strDBName)
        End If

        If blnRetVal Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objAccountsListTable = CreateObject("ADODB.Recordset")
                blnInitTable = OpenRecordSet(objAccountsListTable, "Select * from [tblAccountsList] where 1=2", objConAccountsListTable, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
            Else
                blnInitTable = mGlob.OpenRecordsetEx(objConAccountsListTable, objAccountsListTable, "Select * from [" & ADConnectionManager.GetSQLTablesName() & strResName & "tblAccountsList] where 1=2")
            End If

            If blnInitTable Then
                For lngCounter = 0 To objListView.Rows.Count - 1
                    objAccountsListTable.AddNew()
                    If Not ISEmpty(Trim(strTaskName)) Then objAccountsListTable("TaskName").Value = strTaskName
                    objAccountsListTable("ServerName").Value = strHostName
                    objAccountsListTable("Account Name").Value = objListView.Rows(lngCounter).Cells(0).Value
                    objAccountsListTable("ReportID").Value = strReportID

                    objAccountsListTable.Update()
                Next

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseRecordset(objAccountsListTable, True)
                Else
                    CloseRecordsetEx(objAccountsListTable)
                End If
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(objConAccountsListTable)
            Else
                CloseDBConnectionEx(objConAccountsListTable)
            End If
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseRecordset(objAccountsListTable, True)
        Else
            CloseRecordsetEx(objAccountsListTable)
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseConnection(objConAccountsListTable)
        Else
            CloseDBConnectionEx(objConAccountsListTable)
        End If
    End Sub

    Public Function ListItemPresentBR(ByRef objListView As DataGridView, ByRef strAccountName As String) As Boolean
        On Error Resume Next

        If ISEmpty(strAccountName) Then GoTo HandleExit
        Err.Clear()

        Dim i As Integer
        Dim ii As Integer
        For i = 0 To objListView.Rows.Count - 1
            For ii = 0 To objListView.ColumnCount - 1
                If Not objListView.Rows(i).Cells(ii).Value = Nothing Then
                    Dim str As String = objListView.Rows(i).Cells(ii).Value.ToString
                    If objListView.Rows(i).Cells(ii).Value.ToString().Contains(" (All Shares)") Then

                        Dim str1() As String = str.Split("(")

                        str = str1(0).Trim
                    End If

                    If String.Equals(str, strAccountName, StringComparison.InvariantCultureIgnoreCase) Then
                        ListItemPresentBR = True
                    End If
                End If
            Next
        Next
HandleExit:
    End Function

    Public Function ListItemPresent(ByRef objListView As ListView, ByRef strAccountName As String) As Boolean
        On Error Resume Next

        Dim colData As ListViewItem
        If ISEmpty(strAccountName) Then GoTo HandleExit
        Err.Clear()
        colData = objListView.Items(LCase(strAccountName))
        If Err.Number = 0 And Not colData Is Nothing Then
            ListItemPresent = True
        End If
HandleExit:
    End Function

    Public Function IsValidUNCPath(ByRef strUncpath As String) As Boolean
        IsValidUNCPath = False
        If ISEmpty(strUncpath) Then GoTo HandleExit

        If Left(strUncpath, 2) = "\\" Then
            If Right(strUncpath, 1) = "\" Then
                GoTo HandleExit
            Else
                If Occurs(strUncpath, "\\") <= 1 Then
                    If InStr(strUncpath, "/") = 0 Then
                        If InStr(strUncpath, "[") = 0 Then
                            If InStr(strUncpath, "]") = 0 Then
                                If InStr(strUncpath, ":") = 0 Then
                                    If InStr(strUncpath, "|") = 0 Then
                                        If InStr(strUncpath, "<") = 0 Then
                                            If InStr(strUncpath, ">") = 0 Then
                                                If InStr(strUncpath, "+") = 0 Then
                                                    If InStr(strUncpath, ";") = 0 Then
                                                        If InStr(strUncpath, ",") = 0 Then
                                                            If InStr(strUncpath, "?") = 0 Then
                                                                If InStr(strUncpath, "*") = 0 Then
                                                                    If InStr(strUncpath, "=") = 0 Then
                                                                        If InStr(3, strUncpath, "\") Then
                                                                            IsValidUNCPath = True
                                                                            GoTo HandleExit
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

HandleExit:
    End Function


    Public Function IsValidUNCPathBR(ByRef strUncpath As String) As Boolean
        IsValidUNCPathBR = False
        If ISEmpty(strUncpath) Then GoTo HandleExit
        IsValidUNCPathBR = True

HandleExit:
    End Function

    Public Sub ModifyListItemCheckState(ByRef objListView As ListView, ByRef blnSelect As Boolean)
        Dim lngCounter As Short
        For lngCounter = 0 To objListView.Items.Count - 1
            objListView.Items(lngCounter).Checked = blnSelect
        Next
    End Sub

    Public Sub ModifyListItemCheckStateBR(ByRef objListView As DataGridView, ByRef blnSelect As Boolean)
        Dim lngCounter As Short
        For lngCounter = 0 To objListView.Rows.Count - 1
            objListView.Rows(lngCounter).Selected = blnSelect
        Next
    End Sub
End Module
End Namespace
