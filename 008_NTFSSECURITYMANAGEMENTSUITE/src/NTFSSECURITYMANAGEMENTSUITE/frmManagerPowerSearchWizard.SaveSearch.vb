#Region "Imports"

Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports

#End Region

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmManagerPowerSearchWizard
    Inherits Form

    ''' <summary>
    ''' Show a tooltip text
    ''' </summary>
    ''' <param name="Text"></param>
    ''' <param name="objC"></param>
    ''' <remarks></remarks>
    Private Sub ShowBalloonTip(ByVal Text As String, ByRef objC As IWin32Window, Optional ByVal Caption As String = "", Optional ByRef intIcon As ToolTipIcon = ToolTipIcon.None)
        With Me.ToolTipHelp
            .ToolTipTitle = Caption
            .ToolTipIcon = intIcon
            .ShowAlways = False
            .IsBalloon = False
            .BackColor = Color.AliceBlue
            .Show(Text, objC, 10000)
        End With
    End Sub

    ''' <summary>
    ''' Hide tooltip when mouse click on form
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        MyBase.OnMouseDown(e)
        Me.ToolTipHelp.RemoveAll()
    End Sub

    Private Sub HandleEnterKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles AccountSearchTextBox.KeyDown
        If e.KeyValue = Keys.Enter Then
            AddTypedAccount(Me.RemoveSelectedButton, New EventArgs())
        End If
    End Sub
    Private Sub HideToolTipOnMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles AccountSearchTextBox.MouseDown
        Me.ToolTipHelp.RemoveAll()
    End Sub

    Public Sub AddAccountsFromProfile(ByRef objListView As DataGridView, ByVal dctUserAccounts As Dictionary(Of String, List(Of String)))

        Dim objGrid As DataGridView
        Dim intRowIndex As Integer

        Try

            If dctUserAccounts.Keys.Count > 0 Then

                For Each str As String In dctUserAccounts.Keys
                    Dim tempstr As String = str

                    Dim objValues As New List(Of String)
                    dctUserAccounts.TryGetValue(tempstr, objValues)

                    If ReportHelpers.ListItemPresentBR(objListView, tempstr) = False Then

                        If objListView.InvokeRequired Then

                            objGrid = objListView
                            Dim d As New MethodInvoker(Sub()

                                                           intRowIndex = objGrid.Rows.Add()
                                                           objGrid.Rows(intRowIndex).Cells(0).Value = tempstr
                                                           objGrid.Rows(intRowIndex).Cells(1).Value = objValues(0).ToString
                                                           objGrid.Rows(intRowIndex).Cells(2).Value = "Remove"
                                                           objGrid.Rows(intRowIndex).Cells(2).Style.ForeColor = Color.Blue
                                                           objGrid.Rows(intRowIndex).Cells(2).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                                                           objGrid.Rows(intRowIndex).Tag = objValues(1).ToString
                                                           objGrid.ClearSelection()

                                                       End Sub)

                            objListView.Invoke(d)

                        Else

                            intRowIndex = objListView.Rows.Add()
                            objListView.Rows(intRowIndex).Cells(0).Value = tempstr
                            objListView.Rows(intRowIndex).Cells(1).Value = objValues(0).ToString
                            objListView.Rows(intRowIndex).Cells(2).Value = "Remove"
                            objListView.Rows(intRowIndex).Cells(2).Style.ForeColor = Color.Blue
                            objListView.Rows(intRowIndex).Cells(2).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                            objListView.Rows(intRowIndex).Tag = objValues(1).ToString
                            objListView.ClearSelection()

                        End If

                    End If
                Next
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "AddAccountFromProfile")
        End Try

    End Sub

    Private Function BuildHostListForEnum(ByRef TaskName As String) As String

        Dim strServerList As String = String.Empty

        ' Collect all server list related to the particular search
        Dim objConn As Object = Nothing
        Dim objRs As Object = Nothing

        Dim blnConnStatus As Boolean = False
        Dim recordsetStatus As Boolean = False
        Dim strResName As String = String.Empty

        Try

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objConn = CreateObject("ADODB.Connection")
                blnConnStatus = ReportHelpers.OpenConnection(objConn, Gobj_Manager_DataHandler.DbName("Manager Power Search"))
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                blnConnStatus = ReportHelpers.OpenDBConnectionEx(objConn, Gobj_Manager_DataHandler.SingleSQLDbName("Manager Power Search"))
                strResName = Gobj_Manager_DataHandler.GetTableResName("Manager Power Search")
            End If


            If blnConnStatus Then

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    objRs = CreateObject("ADODB.Recordset")
                    recordsetStatus = ReportHelpers.OpenRecordSet(objRs, "Select * from [tblHostsListForObjectEnum] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(TaskName), objConn, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    recordsetStatus = mGlob.OpenRecordsetEx(objConn, objRs, "Select * from [" & strResName & "tblHostsListForObjectEnum] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(TaskName))
                End If

                If recordsetStatus Then
                    Dim strServer As String

                    Do While Not objRs.EOF
                        strServer = objRs("Host Name").Value

                        'Strip end server details
                        If InStr(strServer, "\") Then
                            strServer = Mid(strServer, InStr(strServer, "\") + 1)
                        End If

                        strServerList = strServerList & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & strServer) & ","
                        objRs.MoveNext()
                    Loop
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ReportHelpers.CloseRecordset(objRs, True)
                    Else
                        ReportHelpers.CloseRecordsetEx(objRs)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseConnection(objConn)
                Else
                    ReportHelpers.CloseDBConnectionEx(objConn)
                End If
            End If

            If Len(strServerList) Then
                strServerList = "(" & Strings.Left(strServerList, Len(strServerList) - 1) & ")"
            End If

        Catch ex As Exception

            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "PrepareSelectedServersListForShareEnum")

            If Not (objRs Is Nothing) Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseRecordset(objRs, True)
                Else
                    ReportHelpers.CloseRecordsetEx(objRs)
                End If
            End If

            If Not (objConn Is Nothing) Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseConnection(objConn)
                Else
                    ReportHelpers.CloseDBConnectionEx(objConn)
                End If
            End If

        End Try

        Return strServerList

    End Function

    Public Sub GetFolderPermBuiltinReportLevelOptions(ByVal strDBFullPath As String, ByVal strReportID As String, ByRef blnHideIdenticalPermissions As Boolean, ByVal strResName As String, Optional ByVal strTaskName As String = "")

        On Error GoTo L1

        Dim objDbConn As Object = Nothing
        Dim objDbRS As Object = Nothing
        Dim blnOpenDbConn As Boolean = False
        Dim blnOpenRs As Boolean = False

        blnHideIdenticalPermissions = False

        'Need to open connection if any of the condition is true
        If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strReportID) = False Or NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strTaskName) = False Then

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objDbConn = CreateObject("ADODB.Connection")
                blnOpenDbConn = ReportHelpers.OpenConnection(objDbConn, strDBFullPath)
                strResName = ""

            Else
                blnOpenDbConn = ReportHelpers.OpenDBConnectionEx(objDbConn, strDBFullPath)

            End If

            If blnOpenDbConn Then
                Dim strCriteria As String = Nothing
                Dim strSQLString As String = "SELECT * FROM [" & strResName & "tblFolderPermReportLevelOptions] "

                If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strReportID) = False Then
                    strCriteria = "WHERE [ReportID] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strReportID)
                End If

                If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strTaskName) = False Then
                    If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strCriteria) = False Then
                        strCriteria = strCriteria & " AND [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName)
                    Else
                        strCriteria = " WHERE [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName)
                    End If
                End If

                strSQLString = strSQLString & strCriteria
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    objDbRS = CreateObject("ADODB.Recordset")
                    blnOpenRs = ReportHelpers.OpenRecordSet(objDbRS, strSQLString, objDbConn, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly)
                Else
                    blnOpenRs = mGlob.OpenRecordsetEx(objDbConn, objDbRS, strSQLString)
                End If

                If blnOpenRs Then

                    If objDbRS.EOF = False Then
                        blnHideIdenticalPermissions = IIf(objDbRS("Hide Identical Permissions").Value = "Y", True, False)
                    End If

                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ReportHelpers.CloseRecordset(objDbRS, True)
                    Else
                        ReportHelpers.CloseRecordsetEx(objDbRS)
                    End If
                End If

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseConnection(objDbConn)
                Else
                    ReportHelpers.CloseDBConnectionEx(objDbConn)
                End If

            End If
        End If
L0:
        If Not (objDbRS Is Nothing) Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.CloseRecordset(objDbRS, True)
            Else
                ReportHelpers.CloseRecordsetEx(objDbRS)
            End If
        End If

        If Not (objDbConn Is Nothing) Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.CloseConnection(objDbConn)
            Else
                ReportHelpers.CloseDBConnectionEx(objDbConn)
            End If
        End If

        Exit Sub
L1:
        WriteToLog(Err.Number, Err.Description, "mGlob", "GetFolderPermBuiltinReportLevelOptions")
        Resume L0
    End Sub

    Public Sub SaveSearch(ByVal blnProceedDataCollection As Boolean, Optional ByRef strSearchReportName As String = Nothing)

        Dim intSearchType As Short = 255
        Dim strTaskName As String = ""
        Dim objSearchCriteriaStringCollection As New List(Of String)
        Dim mCol_Servers As New Dictionary(Of String, List(Of String))

        Dim strSearchName As String = String.Empty
        Dim strSearchFilePath As String = String.Empty
        Dim strUserEnumMode As String = String.Empty
        Dim strProfileName As String = String.Empty
        Dim lngSearchFileNo = 0
        Try

            If (intSearchType > 200 And intSearchType < 300) AndAlso (Me.cmdOK.Text = "&Generate" And Me.cmdOK.Enabled = True) AndAlso Me._includeInheritedFiles = True Then
                'if hide same permission do not checked then ask user for consent to proceed
                If Me.chkHideIdenticalPermissions.CheckState = CheckState.Unchecked Then
                    Dim result As Short
                    result = MsgBox("You have chosen to include files that have the same permissions as that of the parent folder for viewing. This may consume significantly high memory resources depending on the number of files processed." & vbNewLine & vbNewLine & "Do you wish to proceed?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, GStr_MsgCap)
                    If result = MsgBoxResult.No Then
                        Exit Sub
                    Else
                        Me._includeInheritedFiles = False
                    End If
                End If
            End If

            intSearchType = 255

            ReportHelpers.LockWindowUpdate(Me.Handle.ToInt32)
            ReportHelpers.LockWindowUpdate(0)

            'remember the searchtype
            intSearchType = 255

            If intSearchType > 200 And intSearchType < 300 Then

                'Save search in a new search
                If intSearchType > 220 Then

                    strSearchName = strSearchReportName
                    If String.IsNullOrEmpty(strSearchName) Then
                        strSearchName = "<New search(unsaved)>"
                    End If
                    strSearchFilePath = Me.SearchStartTextBox.Text.Trim()

                    If Me.SelectedUserEnumMode.Keys.Count > 0 Then

                        For Each lngLocation As Integer In SelectedUserEnumMode.Keys
                            If lngLocation = FrmCopyPermissionsWizard.UserEnumMode.UserGroupProfile Or lngLocation = FrmCopyPermissionsWizard.UserEnumMode.ComputerProfile Then

                                If lngLocation = FrmCopyPermissionsWizard.UserEnumMode.ComputerProfile Then

                                    Dim strDomainEnumMode As String = String.Empty
                                    Me.SelectedUserEnumMode.TryGetValue(lngLocation, strDomainEnumMode)

                                    Dim strScanProfileType As NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileTypeEnum
                                    If Not ReportHelpers.GetScanProfileType(strDomainEnumMode, strScanProfileType) Then
                                        MsgBox("Unable to retrive profile type for " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strDomainEnumMode) & ". The profile cannot be applied.", MsgBoxStyle.Exclamation, GStr_MsgCap)
                                        Exit Sub
                                    End If

                                    Dim objDomainList As New List(Of String)
                                    Dim colComputerCol As Object = Nothing
                                    Dim colDomainList As Object = Nothing
                                    Dim colOuList As Object = Nothing
                                    Dim objAllList As Object = Nothing

                                    If ReportHelpers.GetDomainListForScanProfile(strDomainEnumMode, colDomainList, colOuList) Then
                                        If Not IsNothing(colDomainList) Then
                                            For c As Integer = 0 To UBound(colDomainList)
                                                If ReportHelpers.GetComputerListForScanProfile(strDomainEnumMode, colDomainList(c), colComputerCol, objAllList) Then
                                                    If Not IsNothing(colComputerCol) Then
                                                        For lngCount As Integer = 0 To UBound(colComputerCol)
                                                            If objDomainList.Contains("D" & colDomainList(c) & "\" & colComputerCol(lngCount)) = False Then
                                                                objDomainList.Add("D" & colDomainList(c) & "\" & colComputerCol(lngCount))
                                                            End If
                                                        Next
                                                    End If
                                                End If

                                            Next
                                        End If
                                    End If

                                    If objDomainList.Count > 0 Then
                                        AddHostsForPermissionsReports("Reports-Enumeration-UserGroups", objDomainList, strSearchName, 1, strDomainEnumMode)
                                    End If
                                End If

                                If lngLocation = FrmCopyPermissionsWizard.UserEnumMode.UserGroupProfile Then
                                    Dim strWorkgroupProfileName As String = String.Empty
                                    Me.SelectedUserEnumMode.TryGetValue(lngLocation, strWorkgroupProfileName)

                                    AddAccountProfileToDbUserEnumeration(strSearchName, "Reports-Enumeration-UserGroups", strWorkgroupProfileName)

                                End If

                                'Save accounts in a search
                                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                                    SaveAccountsListForScanProfileSearch(Me.SummaryGrid, strSearchName, REPORT_ID, Gobj_Manager_DataHandler.DbName("Manager Power Search"))
                                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                                    SaveAccountsListForScanProfileSQLSearch(Me.SummaryGrid, strSearchName, REPORT_ID, mGlob.NTFS_AUDITOR & "-" & My.Computer.Name)
                                End If
                            ElseIf lngLocation = FrmCopyPermissionsWizard.UserEnumMode.Server Then


                                Dim strCustomEnumMode As String = String.Empty
                                Me.SelectedUserEnumMode.TryGetValue(lngLocation, strCustomEnumMode)

                                AddServersForPermissionsReports(strCustomEnumMode, "Reports-Enumeration-UserGroups", strSearchName, 0, "")
                                ValidateProfileAndStoreServers(strSearchName)
                                'Save accounts in a search
                                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                                    SaveAccountsListForSearch(Me.SummaryGrid, strSearchName, REPORT_ID, strCustomEnumMode, Gobj_Manager_DataHandler.DbName("Manager Power Search"))
                                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                                    SaveAccountsListSQLSearch(Me.SummaryGrid, strSearchName, REPORT_ID, strCustomEnumMode, mGlob.NTFS_AUDITOR & "-" & My.Computer.Name)
                                End If

                            End If
                        Next
                    Else
                        'Save accounts in a search
                        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                            SaveAccountsListForSearch(Me.SummaryGrid, strSearchName, REPORT_ID, "", Gobj_Manager_DataHandler.DbName("Manager Power Search"))
                        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                            SaveAccountsListSQLSearch(Me.SummaryGrid, strSearchName, REPORT_ID, "", mGlob.NTFS_AUDITOR & "-" & My.Computer.Name)
                        End If

                    End If

                    SaveSharedFoldersList(Me.ResultsGrid, REPORT_ID, strSearchName, Me._sharedFolderCollection, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, Gobj_Manager_DataHandler.DbName("Manager Power Search"), Gobj_Manager_DataHandler.SingleSQLDbName("Manager Power Search")), Gobj_Manager_DataHandler.GetTableResName("Manager Power Search"))

                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        SaveFolderPermBuiltinReportLevelOptionsForSearch(strSearchName, Gobj_Manager_DataHandler.DbName("Manager Power Search"), REPORT_ID, Me.chkHideIdenticalPermissions.CheckState = CheckState.Checked, Me.ShowAdvancedCheckBox.CheckState = CheckState.Checked, Me.ListAllCheckBox.CheckState = CheckState.Checked)
                    ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                        SaveFolderPermBuiltinReportLevelOptionsSQLForSearch(strSearchName, mGlob.NTFS_AUDITOR & "-" & My.Computer.Name, REPORT_ID, Me.chkHideIdenticalPermissions.CheckState = CheckState.Checked, Me.ShowAdvancedCheckBox.CheckState = CheckState.Checked, Me.ListAllCheckBox.CheckState = CheckState.Checked)
                    End If

                    'Save selected ACE type
                    SaveSelectedAceList(strSearchName, GetSelectedAceType())

                    'Collect and save the selected permission
                    CollectSelectedPermissions()

                    SaveSelectedCommonPermissions(strSearchName)
                    SaveSelectedBasicPermissions(strSearchName)
                    SaveSelectedAdvancedPermissions(strSearchName)

                    'Save starting search string 
                    SavePowerSearchFolderSearchoption(strSearchName, Me.SearchStartStringlist, Me.SearchEndStringlist)

                    If Me.SummaryGrid.Rows.Count > 0 Then
                        strUserEnumMode = "N"
                    Else
                        strUserEnumMode = "Y"
                    End If

                    If Not Me.DomainComboBox.Text = "--Select a Profile--" Then
                        strProfileName = Me.DomainComboBox.Text
                    End If

                    If (Me.ScopeDefaultRadioButton.Checked) Then
                        lngSearchFileNo = 0
                    ElseIf (Me.ScopeCustomRadioButton.Checked) Then
                        lngSearchFileNo = 1
                    ElseIf (Me.ScopeNoneRadioButton.Checked) Then
                        lngSearchFileNo = 2
                    End If

                    SaveReportDetails(strSearchName, strSearchFilePath, _
                                              strUserEnumMode, lngSearchFileNo, _
                                              strProfileName, Me.IsUser, Me.IsLocalGroup, _
                                              Me.IsGlobalGroup, "DACL", _
                                              IIf(Me.ScopeFolderRadioButton.Checked, "Y", "N"))

                    'Save Selected servers for server component enumeration
                    For Each strDomain As String In SelectedDC.Keys
                        Dim strServerName As String = String.Empty
                        SelectedDC.TryGetValue(strDomain, strServerName)
                        ReportHelpers.SaveSelectedServerForAccountEnumeration(strSearchName, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, Gobj_Manager_DataHandler.DbName("Manager Power Search"), Gobj_Manager_DataHandler.SingleSQLDbName("Manager Power Search")), Gobj_Manager_DataHandler.GetTableResName("Manager Power Search"), strDomain, strServerName, DCOption, "", "")
                    Next

                    For Each strWk1 As String In SelectedWk.Keys
                        Dim strPDC As String = String.Empty
                        ReportHelpers.SaveSelectedServerForAccountEnumeration(strSearchName, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, Gobj_Manager_DataHandler.DbName("Manager Power Search"), Gobj_Manager_DataHandler.SingleSQLDbName("Manager Power Search")), Gobj_Manager_DataHandler.GetTableResName("Manager Power Search"), "", "", DCOption, strWk1, strPDC)
                    Next

                    ExecuteHostsListRename(_lastFolderPath, strSearchName)
                    ExecuteHostInputSettingsRename(_lastFolderPath, strSearchName)

                    strSearchReportName = strSearchName
                    If Not blnProceedDataCollection Then
                        PrepareFolderPermissionsReport(REPORT_ID, Me.ResultsGrid, Me.PermissionsTreeView, strSearchName)
                    End If

                End If

                Me._isDirty = False
                Exit Sub

            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "SaveSearch")

        End Try


    End Sub

End Class
End Namespace
