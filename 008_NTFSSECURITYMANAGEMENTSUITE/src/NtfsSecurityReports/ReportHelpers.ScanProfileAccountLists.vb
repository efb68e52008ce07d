' Saves the accounts chosen for a scan profile into tblAccountsList under a report ID, and also
' offers report grid search, profile name checks and domain-qualified computer lists. Each save
' routine first deletes the rows for the report ID, then opens a connection and an empty recordset
' over the table. It appends one row per account, may append a "Same as parent" row, and closes
' the recordset before the connection. The PowerExport routines read
' ADConnectionManager.BackEndDatabase at each open, delete and close to pick Access or SQL
' helpers, so each open must be paired with the close of the same backend. IsValidProfileName
' relies on HasInvalidProfileNameChars, and SearchData relies on ResetCellColors.
Imports NTFSSecurityManagementSuiteCommon

Namespace NtfsSecurityReports
Partial Module ReportHelpers
    ''' <summary>
    ''' Writes the accounts in a DataGridView to the Access table for one report. It uses only the
    ''' ADODB helpers and does not check the backend setting. Cell 0 holds the account name and the
    ''' row Tag holds the server name.
    ''' </summary>
    Public Sub SaveAccountsListForScanProfileBR(ByRef objListView As System.Windows.Forms.DataGridView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strDBName As String, Optional ByVal blnHideIdenticalPermissions As Boolean = True)
        ' With this in place, a failing step is skipped and the next one runs. A failed Update
        ' therefore does not stop the remaining rows from being attempted.
        On Error Resume Next
        Dim i As Int16
        Dim objConnection = Nothing
        Dim objRecordSet = Nothing

        ' Removing the earlier rows for this report ID first means saving again replaces the list
        ' rather than adding to it.
        DeleteTableRows("tblAccountsList", strDBName, "[ReportID] = " & Quotes(strReportID))
        objConnection = CreateObject("ADODB.Connection")
        If OpenConnection(objConnection, strDBName) Then
            objRecordSet = CreateObject("ADODB.Recordset")    'Create a new instance of Recordset Object.
            ' The 1=2 filter returns no rows, so the recordset only supplies the table's columns
            ' for AddNew.
            If OpenRecordSet(objRecordSet, "Select * from [tblAccountsList] where 1=2", objConnection, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic) Then
                For i = 0 To objListView.Rows.Count - 1
                    ' Skips the grid's prompt row, which holds placeholder text rather than an
                    ' account.
                    If (objListView.Rows(i).Cells(0).Value = "Click here to add user or group accounts") Then
                        Continue For
                    End If
                    objRecordSet.AddNew() 'Create a new record.
                    ' TaskName is written only when it is not blank after trimming, so a task name
                    ' made only of spaces leaves the column unset.
                    If Not ISEmpty(Trim(strTaskName)) Then
                        objRecordSet("TaskName").Value = strTaskName
                    End If
                    Dim strWithoutSlash As String = String.Empty
                    ' The Tag may hold a UNC-style server name. For example, "\\FS01" is stored as
                    ' "FS01", while "FS01" is kept as it is.
                    strWithoutSlash = objListView.Rows(i).Tag
                    If Not String.IsNullOrEmpty(strWithoutSlash) Then
                        If (strWithoutSlash.StartsWith("\\")) Then
                            strWithoutSlash = strWithoutSlash.Remove(0, 2)
                        End If
                    End If
                    ' A missing Tag becomes an empty string, so in this routine ServerName is
                    ' always written, possibly as "".
                    If IsNothing(strWithoutSlash) Then
                        strWithoutSlash = ""
                    End If
                    objRecordSet("ServerName").Value = strWithoutSlash
                    objRecordSet("Account Name").Value = objListView.Rows(i).Cells(0).Value
                    objRecordSet("ReportID").Value = strReportID
                    objRecordSet.Update()
                Next i
                ' When identical permissions are not hidden, a marker row "Same as parent" with no
                ' server name is added after the real accounts.
                If Not blnHideIdenticalPermissions Then
                    'add Parent Static ID
                    objRecordSet.AddNew() 'Create a new record.
                    If Not ISEmpty(Trim(strTaskName)) Then
                        objRecordSet("TaskName").Value = strTaskName
                    End If
                    objRecordSet("Account Name").Value = "Same as parent"
                    objRecordSet("ReportID").Value = strReportID
                    objRecordSet.Update()
                End If
                CloseRecordset(objRecordSet, True)
            End If
            CloseConnection(objConnection)
        End If
    End Sub
    ''' <summary>
    ''' Saves the items of a ListView, where Text is the account and Tag is the server, to either
    ''' the Access table or a per-result SQL table. The choice follows
    ''' ADConnectionManager.BackEndDatabase.
    ''' </summary>
    Public Sub SaveAccountsListForScanProfilePowerExport(ByRef objListView As System.Windows.Forms.ListView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strDBName As String, ByVal strResName As String, Optional ByVal blnHideIdenticalPermissions As Boolean = True)
        Dim STATUS As Boolean
        Dim i As Int16
        Dim objConnection = Nothing
        Dim objRecordSet = Nothing

        ' STATUS records whether the connection opened and blnStatus whether the recordset opened.
        ' The Catch block reads both to close only what was actually opened.
        STATUS = False

        Dim blnStatus As Boolean = False
        Try
            If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                DeleteTableRows("tblAccountsList", strDBName, "[ReportID] = " & Quotes(strReportID))
                objConnection = CreateObject("ADODB.Connection")
                STATUS = OpenConnection(objConnection, strDBName)
            Else
                ' The SQL table name is built as GetSQLTablesName() & strResName &
                ' "tblAccountsList" inside brackets. For example, a prefix "X_" and result name
                ' "R1" give [X_R1tblAccountsList]. Rows for the report ID are removed there before
                ' inserting.
                ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName() & strResName & "tblAccountsList]", strDBName, "[ReportID] = " & Quotes(strReportID))
                STATUS = OpenDBConnectionEx(objConnection, strDBName)
            End If
            If STATUS Then
                If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                    objRecordSet = CreateObject("ADODB.Recordset")    'Create a new instance of Recordset Object.
                    blnStatus = OpenRecordSet(objRecordSet, "Select * from [tblAccountsList] where 1=2", objConnection, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    ' Uses the same built table name as the delete above, with the 1=2 filter, so
                    ' only the columns come back.
                    blnStatus = OpenRecordsetEx(objConnection, objRecordSet, "Select * from [" & ADConnectionManager.GetSQLTablesName() & strResName & "tblAccountsList] where 1=2")
                End If
                If blnStatus Then
                    For i = 0 To objListView.Items.Count - 1
                        objRecordSet.AddNew() 'Create a new record.
                        If Not ISEmpty(Trim(strTaskName)) Then
                            objRecordSet("TaskName").Value = strTaskName
                        End If
                        Dim strWithoutSlash As String = objListView.Items(i).Tag
                        If Not String.IsNullOrEmpty(strWithoutSlash) Then
                            If (strWithoutSlash.StartsWith("\\")) Then
                                strWithoutSlash = strWithoutSlash.Remove(0, 2)
                            End If
                        End If
                        ' Unlike the BR routine, an empty or missing server name leaves ServerName
                        ' unset instead of writing "".
                        If Not String.IsNullOrEmpty(strWithoutSlash) Then
                            objRecordSet("ServerName").Value = strWithoutSlash
                        End If
                        objRecordSet("Account Name").Value = objListView.Items(i).Text
                        objRecordSet("ReportID").Value = strReportID
                        objRecordSet.Update()
                    Next i

                    If Not blnHideIdenticalPermissions Then
                        'add Parent Static ID
                        objRecordSet.AddNew() 'Create a new record.
                        If Not ISEmpty(Trim(strTaskName)) Then
                            objRecordSet("TaskName").Value = strTaskName
                        End If

                        objRecordSet("Account Name").Value = "Same as parent"
                        objRecordSet("ReportID").Value = strReportID
                        objRecordSet.Update()
                    End If
                    ' Closes with the helper that matches the one used to open. Access recordsets
                    ' go through CloseRecordset, and SQL recordsets go through CloseRecordsetEx.
                    If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                        CloseRecordset(objRecordSet, True)
                    Else
                        CloseRecordsetEx(objRecordSet)
                    End If
                End If
                If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                    CloseConnection(objConnection)
                Else
                    CloseDBConnectionEx(objConnection)
                End If
            End If
        Catch ex As Exception
            ' On any exception the error is logged and any remaining rows are abandoned. Whatever
            ' was opened is then closed, recordset before connection.
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "SaveAccountsListForScanProfilePowerExport")
            If blnStatus Then
                If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                    CloseRecordset(objRecordSet, True)
                Else
                    CloseRecordsetEx(objRecordSet)
                End If
            End If
            If STATUS Then
                If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                    CloseConnection(objConnection)
                Else
                    CloseDBConnectionEx(objConnection)
                End If
            End If
        End Try
    End Sub
    ''' <summary>
    ''' DataGridView form of the PowerExport save. It skips the prompt row, reads the account from
    ''' cell 0 and the server from the row Tag, and uses the same Access or SQL branching.
    ''' </summary>
    Public Sub SaveAccountsListForScanProfilePowerExportBR(ByRef objListView As System.Windows.Forms.DataGridView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strDBName As String, ByVal strResName As String, Optional ByVal blnHideIdenticalPermissions As Boolean = True)
        Dim STATUS As Boolean
        Dim i As Int16
        Dim objConnection = Nothing
        Dim objRecordSet = Nothing

        STATUS = False

        Dim blnStatus As Boolean = False
        Try
            If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                DeleteTableRows("tblAccountsList", strDBName, "[ReportID] = " & Quotes(strReportID))
                objConnection = CreateObject("ADODB.Connection")
                STATUS = OpenConnection(objConnection, strDBName)
            Else
                ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName() & strResName & "tblAccountsList]", strDBName, "[ReportID] = " & Quotes(strReportID))
                STATUS = OpenDBConnectionEx(objConnection, strDBName)
            End If

            If STATUS Then
                If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                    objRecordSet = CreateObject("ADODB.Recordset")    'Create a new instance of Recordset Object.
                    blnStatus = OpenRecordSet(objRecordSet, "Select * from [tblAccountsList] where 1=2", objConnection, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    blnStatus = OpenRecordsetEx(objConnection, objRecordSet, "Select * from [" & ADConnectionManager.GetSQLTablesName() & strResName & "tblAccountsList] where 1=2")
                End If

                If blnStatus Then
                    For i = 0 To objListView.Rows.Count - 1
                        ' The placeholder row must be compared exactly with this text. Changing
                        ' the grid's prompt text would cause it to be saved as an account.
                        If (objListView.Rows(i).Cells(0).Value = "Click here to add user or group accounts") Then
                            Continue For
                        End If
                        objRecordSet.AddNew() 'Create a new record.
                        If Not ISEmpty(Trim(strTaskName)) Then
                            objRecordSet("TaskName").Value = strTaskName
                        End If
                        Dim strWithoutSlash As String = objListView.Rows(i).Tag
                        If Not String.IsNullOrEmpty(strWithoutSlash) Then
                            If (strWithoutSlash.StartsWith("\\")) Then
                                strWithoutSlash = strWithoutSlash.Remove(0, 2)
                            End If
                        End If
                        ' Turning a missing Tag into "" lets the following IsNullOrEmpty test
                        ' leave ServerName unset in both cases.
                        If IsNothing(strWithoutSlash) Then
                            strWithoutSlash = ""
                        End If
                        If Not String.IsNullOrEmpty(strWithoutSlash) Then
                            objRecordSet("ServerName").Value = strWithoutSlash
                        End If
                        objRecordSet("Account Name").Value = objListView.Rows(i).Cells(0).Value
                        objRecordSet("ReportID").Value = strReportID
                        objRecordSet.Update()
                    Next i

                    ' Adds the "Same as parent" marker row only when identical permissions are to
                    ' be shown. No server name is set on it.
                    If Not blnHideIdenticalPermissions Then
                        'add Parent Static ID
                        objRecordSet.AddNew() 'Create a new record.
                        If Not ISEmpty(Trim(strTaskName)) Then
                            objRecordSet("TaskName").Value = strTaskName
                        End If

                        objRecordSet("Account Name").Value = "Same as parent"
                        objRecordSet("ReportID").Value = strReportID
                        objRecordSet.Update()
                    End If
                    If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                        CloseRecordset(objRecordSet, True)
                    Else
                        CloseRecordsetEx(objRecordSet)
                    End If
                End If
                If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                    CloseConnection(objConnection)
                Else
                    CloseDBConnectionEx(objConnection)
                End If
            End If
        Catch ex As Exception
            ' Logs the failure, then releases the recordset only if it opened and the connection
            ' only if it opened.
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "SaveAccountsListForScanProfilePowerExport")
            If blnStatus Then
                If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                    CloseRecordset(objRecordSet, True)
                Else
                    CloseRecordsetEx(objRecordSet)
                End If
            End If
            If STATUS Then
                If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                    CloseConnection(objConnection)
                Else
                    CloseDBConnectionEx(objConnection)
                End If
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Paints every cell of every row white, clearing earlier highlighting. No value is assigned to
    ''' the result, and SearchData ignores it.
    ''' </summary>
    Private Function ResetCellColors(ByVal ocntrl As System.Windows.Forms.DataGridView) As Boolean
        Try
            Dim LoopVariable As Integer
            Dim LoopVariable2 As Integer

            For LoopVariable = 0 To ocntrl.Rows.Count - 1
                For LoopVariable2 = 0 To ocntrl.Columns.Count - 1
                    ocntrl.Rows.Item(LoopVariable).Cells(LoopVariable2).Style.BackColor = Color.White
                Next LoopVariable2
            Next LoopVariable
        Catch ex As Exception
            ' Errors are logged, and the loop stops at the first cell that fails.
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "SetDefault")
        End Try
    End Function
    ''' <summary>
    ''' Resets cell colors before every search so highlights from an earlier key do not remain. An
    ''' empty or missing key only clears the grid.
    ''' </summary>
    Public Sub SearchData(ByVal SearchKey As String, ByVal dgGrid As System.Windows.Forms.DataGridView)
        Try
            Dim searchdate As New NTFSSecurityManagementSuite.FindData

            If Not String.IsNullOrEmpty(SearchKey) Then
                ResetCellColors(dgGrid)
                ' Searching is handed to FindData.FindDataInReport with the grid and the key.
                searchdate.FindDataInReport(dgGrid, SearchKey)
            Else
                'clear the search
                ResetCellColors(dgGrid)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "SearchData")
        End Try
    End Sub
    Public Function IsValidProfileName(ByVal strAccountName As String, ByVal itemtocheck As String) As Boolean
        Try
            IsValidProfileName = False
            Dim strName As String = Trim(strAccountName)
            ' An empty trimmed name gives -1 here, which fails the index test below, so the result
            ' stays False.
            Dim intex As Int16 = strName.IndexOf(itemtocheck)
            If (Not String.IsNullOrEmpty(strName) AndAlso intex > 0 AndAlso intex <> strName.Length - 1) Then
                Dim before As String = strName.Substring(0, intex)
                ' The separator is treated as one character, so the text after it starts at intex
                ' + 1.
                Dim after As String = strName.Substring(intex + 1)
                If Not before.EndsWith(Space(1)) AndAlso Not after.StartsWith(Space(1)) Then
                    after = Trim(before) & itemtocheck & Trim(after)
                    ' When the first and last index match, the separator occurs only once in the
                    ' rebuilt name.
                    If after.IndexOf(itemtocheck) = after.LastIndexOf(itemtocheck) Then
                        If Not after.Substring(after.IndexOf(itemtocheck) + 1) = "." Then
                            If Not HasInvalidProfileNameChars(after) Then
                                ' Compares the text before the first separator with the text after
                                ' the last one. Equal halves are rejected.
                                If (Not Mid(after, 1, InStr(1, after, itemtocheck) - 1) = Mid(after, InStrRev(after, itemtocheck) + 1)) Then
                                    IsValidProfileName = True
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "IsValidProfileName")
            IsValidProfileName = False
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Returns True when the name contains any of the listed characters. If the name is Nothing,
    ''' IndexOfAny throws, the error is logged, and the earlier False assignment is what gets
    ''' returned.
    ''' </summary>
    Public Function HasInvalidProfileNameChars(ByVal strAccountName As String) As Boolean
        Dim sTemp As String
        Try
            HasInvalidProfileNameChars = False
            sTemp = strAccountName
            If (sTemp.IndexOfAny(New Char() {"/"c, """"c, "["c, "]"c, ":"c, "|"c, "<"c, ">"c, "+"c, "="c, ";"c, ","c, "?"c, "*"c}) = -1) Then
                HasInvalidProfileNameChars = False
                Exit Function
            End If
            HasInvalidProfileNameChars = True
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "HasInvalidProfileNameChars")
        End Try
    End Function

    ''' <summary>
    ''' Fills computerlist with entries in the form "domain\computer" for the domains stored in a
    ''' scan profile. The list is cleared first, so it only ever holds this call's results.
    ''' </summary>
    Public Sub GetDomianwithComputerListView(ByVal profilename As String, ByRef computerlist As System.Collections.Generic.List(Of String))
        Dim objComputer = New Object()
        Dim objDomain = New Object()
        Try
            computerlist.Clear()

            ' The entries looped over below come from the first output argument, objComputer, and
            ' each is used as a domain name for the next lookup. The current path and an error log
            ' path are passed to the ComputerBrowser helpers.
            If ComputerBrowser.AppHelpers.GetDomainListForScanProfile(profilename, objComputer, objDomain, CurrentPath(), CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log")) Then
                If Not objComputer Is Nothing Then
                    For Each domin In objComputer
                        Dim lstcomputer = New Object()
                        Dim objNetType = New Object()
                        ComputerBrowser.AppHelpers.GetComputerListForScanProfile(profilename, CType(domin, String), lstcomputer, objNetType, CurrentPath(), CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"))

                        For Each computername As String In lstcomputer
                            ' Joins domain and computer with a backslash. For example, "CORP" and
                            ' "PC1" give "CORP\PC1", and repeats of that pair are added only once.
                            If Not computerlist.Contains(domin & "\" & computername) Then
                                computerlist.Add(domin & "\" & computername)
                            End If
                        Next

                    Next
                End If
            End If


        Catch ex As Exception
            ' Any failure is logged and the list keeps whatever entries were added before the
            ' error.
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetDomianComputerListView")
        End Try
    End Sub


End Module

End Namespace
