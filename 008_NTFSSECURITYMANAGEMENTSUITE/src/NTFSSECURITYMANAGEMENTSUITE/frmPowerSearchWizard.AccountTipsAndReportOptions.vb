' Code for the account step of the search wizard and for the report settings it reads from the
' database. Help text for account names appears in the shared HeaderToolTip when requested and is
' dismissed by any mouse press on the form or the account box. Pressing Enter in the account box
' runs the add-account handler. Saved profile accounts are added as grid rows, and the work is
' passed to the grid's UI thread when the call comes from another thread. Both database routines
' choose Access or SQL Server helpers from BackEndDatabase, open a connection and then a
' recordset, read the rows, and close the recordset before the connection.
Imports System.Runtime.InteropServices
Imports System.ServiceProcess
Imports System.Text.RegularExpressions
Imports NTFSSecurityManagementSuiteCommon
Imports V = NTFSSecurityManagementSuiteCommon.Common
Imports NTFSSecurityManagementSuiteCommon.ADConnectionManager
Imports NtfsSecurityReports


Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmPowerSearchWizard
    Inherits System.Windows.Forms.Form


    Private Sub OnAccountHelpClick(ByVal e As System.Object, ByVal m As System.EventArgs)
        ' The help is anchored to AccountTextBox, so it appears next to the box where the names
        ' are typed.
        Call ShowAccountToolTip( _
            "Enter user or group account names for which you" & vbCrLf & _
            "would like to view permissions on files/folders. " & vbCrLf & vbCrLf & _
            "Example. " & vbCrLf & _
            "For Builtin account, BUILTIN\Administrators" & vbCrLf & _
            "For domain account, <Domain Name>\<Account Name>" & vbCrLf & _
            "For WellKnown SID, <Account Name>" & vbCrLf & _
            "For Local account, <Server Name>\<Account Name>", _
            AccountTextBox, _
            "Specify User/Group Accounts", _
            ToolTipIcon.Info)

        Call ShowAccountToolTip( _
            "Enter user or group account names for which you" & vbCrLf & _
            "would like to view permissions on files/folders. " & vbCrLf & vbCrLf & _
            "Example. " & vbCrLf & _
            "For Builtin account, BUILTIN\Administrators" & vbCrLf & _
            "For domain account, <Domain Name>\<Account Name>" & vbCrLf & _
            "For WellKnown SID, <Account Name>" & vbCrLf & _
            "For Local account, <Server Name>\<Account Name>", _
            AccountTextBox, _
            "Specify User/Group Accounts", _
            ToolTipIcon.Info)
    End Sub


    ''' <summary>
    ''' HeaderToolTip is one shared component, so the title, icon and style are set again on every
    ''' call before Show. The 10000 passed to Show is a duration in milliseconds, so the tip closes
    ''' on its own after ten seconds. With ShowAlways False, the tip is shown only while the form is
    ''' active.
    ''' </summary>
    Private Sub ShowAccountToolTip(ByVal Str As String, ByRef Obj As IWin32Window, Optional ByVal Title As String = "", Optional ByRef Icon As ToolTipIcon = ToolTipIcon.None)
        With HeaderToolTip
            .ToolTipTitle = Title
            .ToolTipIcon = Icon
            .ShowAlways = False
            .IsBalloon = False
            .BackColor = Color.AliceBlue
            .Show(Str, Obj, 10000)
        End With
    End Sub

    ''' <summary>
    ''' Event triggers to hide tool tip while mouse down
    ''' </summary>
    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseDown(e)
        ' The base handler runs first so normal mouse-down handling still happens. RemoveAll then
        ' hides the help, so a click anywhere on the form closes it before the ten seconds are up.
        HeaderToolTip.RemoveAll()
    End Sub


    Private Sub OnAccountKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles AccountTextBox.KeyDown
        ' KeyValue 13 is the Enter key. Pressing Enter in the box calls the same handler the add
        ' action uses, with NextButton as the sender.
        If e.KeyValue = 13 Then
            Call AddAccountClick(NextButton, New System.EventArgs())
        End If
    End Sub

    Private Sub OnAccountMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles AccountTextBox.MouseDown
        ' Clicking into the account box dismisses the help so it does not cover what the user
        ' types.
        HeaderToolTip.RemoveAll()
    End Sub


    '++++++++++++++++++++++++++++++++++++++++++++++to add profile accounts++++++++++++++++++++++++++++++++++++++++++++
    Sub AddAccountsFromProfile(ByRef objListView As DataGridView, ByVal dctUserAccounts As Dictionary(Of String, List(Of String)))
        ' Each dictionary key becomes column 0. Item 0 of its list goes to column 1 and item 1 to
        ' the row Tag. A key already in the grid, as judged by ReportHelpers.ListItemPresentBR, is
        ' skipped, so repeated calls do not duplicate rows. A list with fewer than two items
        ' throws, the Catch logs the error, and no later keys are processed.
        Dim DtRow As Integer
        Dim objGridView As DataGridView
        Try

            If dctUserAccounts.Keys.Count > 0 Then

                For Each item As String In dctUserAccounts.Keys
                    Dim objUserAccountList As New List(Of String)
                    ' The key comes from Keys, so the lookup finds it and replaces the freshly
                    ' created list.
                    dctUserAccounts.TryGetValue(item, objUserAccountList)

                    If (ReportHelpers.ListItemPresentBR(objListView, item) = False) Then
                        ' When called off the UI thread, all row edits are marshalled through
                        ' Invoke, which waits until they finish. DtRow is therefore assigned
                        ' inside the lambda.
                        If objListView.InvokeRequired Then
                            ' Visual Basic does not allow a ByRef parameter inside a lambda, so
                            ' the grid is copied into a local first.
                            objGridView = objListView
                            objListView.Invoke(New MethodInvoker(Sub()
                                                                     DtRow = objGridView.Rows.Add

                                                                     objGridView.Rows(DtRow).Cells(0).Value = item
                                                                     objGridView.Rows(DtRow).Cells(1).Value = objUserAccountList.Item(0)
                                                                     ' The third column holds the text "Remove", drawn in
                                                                     ' blue and underlined to look like a link.
                                                                     objGridView.Rows(DtRow).Cells(2).Value = "Remove"
                                                                     objGridView.Rows(DtRow).Cells(2).Style.ForeColor = Color.Blue
                                                                     objGridView.Rows(DtRow).Cells(2).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                                                                     objGridView.Rows(DtRow).Tag = objUserAccountList.Item(1)
                                                                     ' ClearSelection keeps the new row from being left
                                                                     ' highlighted.
                                                                     objGridView.ClearSelection()
                                                                 End Sub))
                        Else
                            DtRow = objListView.Rows.Add

                            objListView.Rows(DtRow).Cells(0).Value = item
                            objListView.Rows(DtRow).Cells(1).Value = objUserAccountList.Item(0).ToString()
                            objListView.Rows(DtRow).Cells(2).Value = "Remove"
                            objListView.Rows(DtRow).Cells(2).Style.ForeColor = Color.Blue
                            objListView.Rows(DtRow).Cells(2).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                            objListView.Rows(DtRow).Tag = objUserAccountList.Item(1).ToString()
                            objListView.ClearSelection()
                        End If
                    End If
                Next item

            End If
        Catch ex As Exception
            ' Inside a Catch, Err reflects the caught exception, so its number and description are
            ' what get logged.
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "AddAccountFromProfile")
        End Try
    End Sub

    ''' <summary>
    ''' Builds a parenthesised, comma-separated list of UNC host names for the task. The result is
    ''' an empty string when no rows match, when no connection opens, when the backend is neither
    ''' type, or after a logged error.
    ''' </summary>
    Private Function PrepareSelectedServersListForShareEnum(ByRef strTaskName As String) As String
        Dim objConnection, objRecordSet As Object
        Dim blnIsDBOpened, blnIsRecordSetOpened As Boolean
        Dim strServerName, strServers, strResName As String
        strServers = String.Empty

        objConnection = Nothing : objRecordSet = Nothing : blnIsDBOpened = False : blnIsRecordSetOpened = False : strResName = String.Empty
        Try
            ' Access opens a database file by name. SQL Server needs a resource name, which is
            ' added to the table name below.
            If (BackEndDatabase = mGlob.backendDatabase.MSAccess) Then

                objConnection = CreateObject("ADODB.Connection")
                blnIsDBOpened = ReportHelpers.OpenConnection(objConnection, GObj_DataHandler.DbName("Power Search"))
            ElseIf (BackEndDatabase = mGlob.backendDatabase.SQLServer) Then
                blnIsDBOpened = ReportHelpers.OpenDBConnectionEx(objConnection, GObj_DataHandler.SingleSQLDbName("Power Search"))
                strResName = GObj_DataHandler.GetTableResName("Power Search")
            End If

            If (blnIsDBOpened = True) Then

                If (BackEndDatabase = mGlob.backendDatabase.MSAccess) Then

                    objRecordSet = CreateObject("ADODB.Recordset")
                    blnIsRecordSetOpened = ReportHelpers.OpenRecordSet(objRecordSet, "Select * from [tblHostsListForObjectEnum] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName), objConnection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly)

                ElseIf (BackEndDatabase = mGlob.backendDatabase.SQLServer) Then

                    ' On SQL Server the table name is the GetSQLTablesName() prefix, then
                    ' strResName, then the base table name.
                    blnIsRecordSetOpened = mGlob.OpenRecordsetEx(objConnection, objRecordSet, "Select * from [" & GetSQLTablesName() & strResName & "tblHostsListForObjectEnum] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))
                End If

                If blnIsRecordSetOpened = True Then

                    Do While Not objRecordSet.EOF
                        strServerName = objRecordSet("Host Name").Value
                        ' InStr returns 0 when there is no backslash, and any other value counts
                        ' as True. A name such as DOMAIN\FS01 keeps only the part after the first
                        ' backslash, FS01.
                        If InStr(strServerName, "\") Then
                            strServerName = Mid(strServerName, (InStr(strServerName, "\") + 1))
                        End If
                        ' Each host becomes a UNC name, quoted by mGlob.Quotes and
                        ' followed by a comma. Hosts FS01 and FS02 build
                        ' Quotes("\\FS01"),Quotes("\\FS02"), with a trailing comma.
                        strServers = (strServers & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" + strServerName) & ",")
                        ' Without MoveNext the recordset would never reach EOF and the loop would
                        ' not end.
                        objRecordSet.MoveNext()
                    Loop


                    ' The recordset is closed before its connection, using the close helper that
                    ' matches the backend.
                    If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ReportHelpers.CloseRecordset(objRecordSet, True)
                    Else
                        ReportHelpers.CloseRecordsetEx(objRecordSet)
                    End If
                End If

                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseConnection(objConnection)
                Else
                    ReportHelpers.CloseDBConnectionEx(objConnection)
                End If
            End If

            ' Len is nonzero only when at least one host was added. For example, "A,B," loses its
            ' final comma and becomes "(A,B)".
            If Len(strServers) Then
                '// Remove the last character that is a COMMA
                strServers = Strings.Left(strServers, (Len(strServers) - 1))
                strServers = "(" & strServers & ")"
            End If

        Catch Ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "PrepareSelectedServersListForShareEnum")
        End Try

        Return strServers

    End Function

    ''' <summary>
    ''' The ByRef flag starts as False and becomes True only when the first matching row holds "Y"
    ''' in Hide Identical Permissions. If both strReportID and strTaskName are empty, the database
    ''' is never opened.
    ''' </summary>
    Sub GetFolderPermBuiltinReportLevelOptions(ByVal strDBFullPath As String, ByVal strReportID As String, ByRef blnHideIdenticalPermissions As Boolean, _
                                               ByVal strResName As String, Optional ByVal strTaskName As String = "")
        On Error GoTo L1

        Dim strSQL, strWhere As String
        Dim objConnection, objRecordSet As Object
        Dim blnIsDBOpened, blnIsRecordSetOpened As Boolean

        objConnection = Nothing : objRecordSet = Nothing : blnIsDBOpened = False : blnIsRecordSetOpened = False
        blnHideIdenticalPermissions = False

        ' Either a report ID or a task name is enough to run the query, because Or is used.
        If (NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strReportID) = False Or NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strTaskName) = False) Then

            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                objConnection = CreateObject("ADODB.Connection")
                blnIsDBOpened = ReportHelpers.OpenConnection(objConnection, strDBFullPath)
                ' Access tables carry no resource prefix, so the name passed in is cleared.
                strResName = ""
            Else
                blnIsDBOpened = ReportHelpers.OpenDBConnectionEx(objConnection, strDBFullPath)
            End If

            If (blnIsDBOpened = True) Then

                strSQL = Nothing : strWhere = Nothing
                strSQL = "SELECT * FROM [" & GetSQLTablesName() & strResName & "tblFolderPermReportLevelOptions] "

                ' Filters are combined as follows: with both values the clause is "WHERE
                ' [ReportID] = … AND [TaskName] = …"; with only a task name it is " WHERE
                ' [TaskName] = …"; with only an ID it is "WHERE [ReportID] = …".
                If (NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strReportID) = False) Then
                    strWhere = "WHERE [ReportID] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strReportID)
                End If

                If (NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strTaskName) = False) Then
                    If (NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strWhere) = False) Then
                        strWhere = strWhere & " AND [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName)
                    Else
                        strWhere = " WHERE [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName)
                    End If
                End If

                strSQL = strSQL & strWhere

                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                    objRecordSet = CreateObject("ADODB.Recordset")
                    blnIsRecordSetOpened = ReportHelpers.OpenRecordSet(objRecordSet, strSQL, objConnection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly)
                Else
                    blnIsRecordSetOpened = mGlob.OpenRecordsetEx(objConnection, objRecordSet, strSQL)
                End If

                If (blnIsRecordSetOpened = True) Then

                    ' Only the first row is read; any further matches are ignored.
                    If (Not objRecordSet.EOF) Then
                        blnHideIdenticalPermissions = IIf(objRecordSet("Hide Identical Permissions").Value = "Y", True, False)
                    End If

                    If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ReportHelpers.CloseRecordset(objRecordSet, True)
                    Else
                        ReportHelpers.CloseRecordsetEx(objRecordSet)
                    End If
                End If

                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseConnection(objConnection)
                Else
                    ReportHelpers.CloseDBConnectionEx(objConnection)
                End If
            End If
        End If

' Both the normal path and the error path (through Resume L0) reach this point. On the error path,
' this is what closes a recordset or connection left open when the failure happened part-way
' through.
L0:
        If (objRecordSet Is Nothing = False) Then
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.CloseRecordset(objRecordSet, True)
            Else
                ReportHelpers.CloseRecordsetEx(objRecordSet)
            End If
        End If

        If (objConnection Is Nothing = False) Then
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.CloseConnection(objConnection)
            Else
                ReportHelpers.CloseDBConnectionEx(objConnection)
            End If
        End If
        ' Exit Sub stops the normal path from falling into the error handler.
        Exit Sub

L1:
        WriteToLog(Err.Number, Err.Description, "mGlob", "GetFolderPermBuiltinReportLevelOptions")
        ' Resume L0 clears the error and jumps to the cleanup. The flag keeps whatever value it
        ' had when the error happened, which is False unless the row was already read.
        Resume L0
    End Sub

End Class
End Namespace
