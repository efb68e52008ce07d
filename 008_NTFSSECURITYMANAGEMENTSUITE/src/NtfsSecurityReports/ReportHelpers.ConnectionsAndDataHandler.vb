' Shared helpers for the report windows of an MDI application: an F5 refresh of the active child
' window, a server-name format check, grid row heights, ADO connection and recordset open and
' close wrappers, status labels built from the active window's Tag letters, and loading the global
' data handler objects from a form. Most routines work late-bound on MainForm.ActiveMdiChild
' through CObj, so every member they touch must exist on that form at run time. SetDataHandler
' writes GStr_Resource, and RefreshData and SetStatus branch on that value. The ADO wrappers log
' errors through WriteToLog instead of passing them to the caller.
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.mGlob

Namespace NtfsSecurityReports
Partial Module ReportHelpers

    ''******************************************************************************
    ''** Arguments:
    ''**    IN:     KeyCode
    ''**    OUT:    NA
    ''**
    ''** Called By:
    ''**
    ''** Description:
    ''** This Funtion is used to refresh what is displayed currently.
    ''**
    ''*******************************************************************************
    Public Sub RefreshData(ByRef KeyCode As Integer, Optional ByRef refreshWhat As NTFSSecurityManagementSuiteCommon.mVariables.SourceControlEnum = NTFSSecurityManagementSuiteCommon.mVariables.SourceControlEnum.SourceControlNothing)
        Dim bIsDomainLevel As Boolean
        Dim StrSubSel As String
        Dim dtReportDate As String = ""
        Dim strActiveControlName As String = String.Empty

        dtReportDate = String.Empty
        ' Only F5 starts a refresh; any other key returns before any form is read.
        If KeyCode <> System.Windows.Forms.Keys.F5 Then
            Exit Sub
        End If

        ' The focused control's name is kept so that focus in tvwEnterprise also rebuilds the
        ' tree, even when refreshWhat is left at SourceControlNothing.
        If Not CObj(MainForm.ActiveMdiChild).ActiveControl Is Nothing Then
            strActiveControlName = CObj(MainForm.ActiveMdiChild).ActiveControl.Name
        End If

        ' These report-style windows gather their data again through their own Collect(True) and
        ' skip all tree and node handling below.
        If MainForm.ActiveMdiChild.Name = "frmBuiltinReport" Or MainForm.ActiveMdiChild.Name = "frmPowerSearchReports" Or MainForm.ActiveMdiChild.Name = "frmManagerPowerSearchReports" Or MainForm.ActiveMdiChild.Name = "frmPermissionsChangeHistory" Or MainForm.ActiveMdiChild.Name = "frmCAPHistory" Or MainForm.ActiveMdiChild.Name = "frmCompareReports" Or MainForm.ActiveMdiChild.Name = "frmVulnerabilitiesReports" Then
            CObj(MainForm.ActiveMdiChild).Collect(True)
            Exit Sub
        End If

        If refreshWhat = NTFSSecurityManagementSuiteCommon.mVariables.SourceControlEnum.SourceControlTreeView Or strActiveControlName = "tvwEnterprise" Then

            ' Domains and EnvironmentInfos count as domain level; at that level no scan profile is
            ' read, StrSubSel stays Nothing, and the full domain tree is loaded.
            If GObj_DataHandler.GStr_Resource = "Domains" Or GObj_DataHandler.GStr_Resource = "EnvironmentInfos" Then
                bIsDomainLevel = True
            Else
                bIsDomainLevel = False
            End If

            StrSubSel = Nothing
            If bIsDomainLevel = False Then
                StrSubSel = CObj(MainForm.ActiveMdiChild).ScanProfileName
            End If

            ' An empty profile name loads every domain into the tree; a named profile loads only
            ' that profile's domains through LoadDomainsForProfile.
            If ISEmpty(StrSubSel) = True Then
                FillTreeWithDomains(CObj(MainForm.ActiveMdiChild).tvwEnterprise, bIsDomainLevel, True, "computers", True)
            Else
                LoadDomainsForProfile(StrSubSel, CObj(MainForm.ActiveMdiChild).tvwEnterprise, bIsDomainLevel, True, "computers")
            End If
            ' Nodes(0) is expanded, so the loaders above must leave at least one root node.
            CObj(MainForm.ActiveMdiChild).tvwEnterprise.Nodes(0).Expand()

            ' Copies TreeLastRefreshed onto the form after the rebuild, then selects the tab again
            ' for the current resource.
            CObj(MainForm.ActiveMdiChild).GDt_TreeLastRefresh = TreeLastRefreshed
            SetTabSel(MainForm.ActiveMdiChild, GObj_DataHandler.GStr_Resource, True)

        End If
        ' Both branches call NodeClicked with the same arguments. Only for Domains and Resources
        ' is dtReportDate then copied to the form's ReportDate, and only when NodeClicked has left
        ' it non-empty, so an existing date is never overwritten with blank.
        If GObj_DataHandler.GStr_Resource = "Domains" Or GObj_DataHandler.GStr_Resource = "Resources" Then
            NodeClicked(MainForm.ActiveMdiChild, True, dtReportDate, True, True)
            If dtReportDate <> String.Empty Then
                CObj(MainForm.ActiveMdiChild).ReportDate = dtReportDate
            End If
            Exit Sub
        Else
            NodeClicked(MainForm.ActiveMdiChild, True, dtReportDate, True, True)
            Exit Sub
        End If
    End Sub
    ''******************************************************************************
    ''** Arguments:
    ''**    IN:     server name
    ''**    OUT:    NA
    ''**
    ''** Called By:
    ''**
    ''** Description:
    ''** This Funtion is used to check if server name is valid.
    ''**
    ''*******************************************************************************
    Public Function IsValidServer(ByVal AStr_ServerName As String) As Boolean
        Dim AInt_AtTheRatePos As Short
        Dim bResult As Boolean = False

        ' Accepts only a trimmed name with exactly one backslash and text on both sides.
        ' "DOMAIN\HOST" gives True. "HOST" (position 0), "\HOST" (position 1), "DOMAIN\" (position
        ' equals length) and "A\B\C" give False. Blank or whitespace-only input gives False.
        AStr_ServerName = Trim(AStr_ServerName)
        If Len(AStr_ServerName) = 0 Then
            Return bResult
        End If
        ' InStr is 1-based and returns 0 when the backslash is missing.
        AInt_AtTheRatePos = InStr(AStr_ServerName, "\")
        If AInt_AtTheRatePos = 0 Or AInt_AtTheRatePos = 1 Or AInt_AtTheRatePos = Len(AStr_ServerName) Then
            Return bResult
        End If
        ' Searches only after the first backslash; finding a second one leaves the result False.
        If InStr(AInt_AtTheRatePos + 1, AStr_ServerName, "\") <= 0 Then
            bResult = True
        End If
        Return bResult
    End Function
    ''******************************************************************************
    ''** Arguments:
    ''**    IN:     Grd,RowHeight
    ''**    OUT:    NA
    ''**
    ''** Called By:
    ''**
    ''** Description:
    ''** This Funtion is used to set row height of grid.
    ''**
    ''*******************************************************************************
    Public Sub SetRowHeight(ByRef Grd As Object, ByRef RowHeight As Short)
        Dim IByt_Count As Integer
        ' Row 0 keeps its height. When Rows is 0 or 1 the loop does not run.
        For IByt_Count = 1 To Grd.Rows - 1
            Grd.set_RowHeight(IByt_Count, RowHeight)
        Next
    End Sub
    ''******************************************************************************
    ''** Arguments:
    ''**    IN:     objConnection, databasename
    ''**    OUT:    mobjConection, boolean
    ''**
    ''** Called By:
    ''**
    ''** Description:
    ''** This Funtion is used to set open a connection to the database.
    ''**
    ''*******************************************************************************
    Public Function OpenConnection(ByRef objConnection As Object, ByVal strDatabaseName As String) As Boolean
        On Error GoTo ErrHandler

        ' A Nothing connection returns False without logging. Otherwise the Jet OLE DB 4.0
        ' provider is set before Open, and strDatabaseName is passed to Open as the connection
        ' string.
        OpenConnection = False

        If Not objConnection Is Nothing Then
            With objConnection
                .Provider = "Microsoft.Jet.OLEDB.4.0"
                .Open(strDatabaseName)
            End With
            OpenConnection = True
        End If

Continue_ErrHandler:
        Exit Function

' A failure while setting the provider or opening is logged and returns False; the Resume clears
' the error state before leaving.
ErrHandler:
        OpenConnection = False
        WriteToLog(Err.Number, Err.Description, "mGlob", "NTFSSAMain-OpenConnection")
        Resume Continue_ErrHandler
    End Function
    ''******************************************************************************
    ''** Arguments:
    ''**    IN:     aObjRS, AStr_Query, aObjCn, AE_CursorType, AE_LockType
    ''**    OUT:    aObjRS, True or False
    ''**
    ''** Called By:
    ''**
    ''** Description:
    ''** This Funtion is used to open a recordset.
    ''**
    ''*******************************************************************************
    Public Function OpenRecordSet(ByRef aObjRs As Object, ByVal AStr_Query As String, ByVal aObjCn As Object, Optional ByVal AE_CursorType As CursorTypes = CursorTypes.adOpenDynamic, Optional ByVal AE_LockType As LockTypes = LockTypes.adLockPessimistic) As Boolean
        On Error GoTo ErrHandler
        ' The result starts as True, so a Nothing recordset returns True although nothing is
        ' opened.
        OpenRecordSet = True

        If aObjRs Is Nothing = False Then
            With aObjRs
                .LockType = AE_LockType
                .CursorType = AE_CursorType
                ' The cursor location is always client side. For client cursors ADO supports only
                ' a static cursor, so the requested cursor type may be replaced.
                .CursorLocation = CursorLocationEnum.adUseClient
                .ActiveConnection = aObjCn
                .Open(AStr_Query)
            End With
        End If

        Exit Function
' There is no Resume here. The function ends with False after logging, and the error stays in Err.
ErrHandler:
        OpenRecordSet = False
        WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "OpenRecordset")
    End Function
    ''******************************************************************************
    ''** Arguments:
    ''**    IN:     aObjCn, Database
    ''**
    ''** Called By:
    ''**
    ''** Description:
    ''** This Funtion is used to close the connection.
    ''**
    ''*******************************************************************************
    Public Sub CloseConnection(ByRef aObjCn As Object)

        On Error GoTo ErrHandler
        If aObjCn Is Nothing Then
            Exit Sub
        End If
        ' A state of 1 is adStateOpen, so only an open connection is closed. Because aObjCn is
        ' ByRef, the caller's variable is then set to Nothing.
        If aObjCn.state = 1 Then
            aObjCn.Close()
        End If
        aObjCn = Nothing
        Exit Sub
' Resume Next continues after the failing statement, so a failed Close still reaches the line that
' sets the reference to Nothing.
ErrHandler:
        WriteToLog(Err.Number, Err.Description, "mGlob", "CloseConnection")
        Resume Next
    End Sub
    ''******************************************************************************
    ''** Arguments:
    ''**    IN:     aObjRS, abSetNothing
    ''**    OUT:    NA
    ''**
    ''** Called By:
    ''**
    ''** Description:
    ''** This Funtion is used to close the recordset.
    ''**
    ''*******************************************************************************
    Public Sub CloseRecordset(ByRef aObjRs As Object, Optional ByRef abSetNothing As Boolean = True)
        On Error GoTo ErrHandler

        If aObjRs Is Nothing Then
            Exit Sub
        End If
        ' If the first Close fails, the error is logged and CancelUpdate then Close are tried
        ' again under ErrHandler. Each further failure is logged and skipped by Resume Next
        ' instead of ending the routine.
        If aObjRs.state = 1 Then
            On Error Resume Next
            aObjRs.Close()
            If Err.Number Then
                WriteToLog(Err.Number, Err.Description, "mGlob", "CloseRecordset")
                On Error GoTo ErrHandler
                aObjRs.CancelUpdate()
                aObjRs.Close()
            End If
            On Error GoTo ErrHandler
        End If
        ' With abSetNothing False the caller keeps its reference to the closed recordset.
        If abSetNothing Then aObjRs = Nothing

        Exit Sub
ErrHandler:
        WriteToLog(Err.Number, Err.Description, "mGlob", "CloseRecordset")
        Resume Next
    End Sub
    ''******************************************************************************
    ''** Arguments:
    ''**    IN:     NA
    ''**    OUT:    NA
    ''**
    ''** Called By:
    ''**
    ''** Description:
    ''** This Funtion sets the text in the status bar.
    ''**
    ''*******************************************************************************
    Public Sub SetStatus()
        Dim strReportName As String = String.Empty
        With CObj(MainForm.ActiveMdiChild)
            ' The form's Tag is searched for flag letters: C, V and F set the cancelled,
            ' customized and filtered indicators on the main form.
            MainForm.SetCancelled(InStr(.Tag, "C") <> 0)
            MainForm.SetCustomized(InStr(.Tag, "V") <> 0)
            MainForm.SetFiltered(InStr(.Tag, "F") <> 0)
            ' Data counts as available as soon as Grd1 has any column.
            MainForm.SetDataAvailable(.Grd1.columncount > 0)
            ' The status, filter and date labels are written only for Domains and Resources
            ' windows.
            If GObj_DataHandler.GStr_Resource = "Domains" Or GObj_DataHandler.GStr_Resource = "Resources" Then
                ' C is tested before D, so a Tag such as "CD" shows Canceled. With neither letter
                ' present, the form's own ReportStatus text is shown.
                If InStr(.Tag, "C") Then
                    CObj(MainForm.ActiveMdiChild).lblDcStatus.Text = "Status: Canceled"
                ElseIf InStr(.Tag, "D") Then
                    CObj(MainForm.ActiveMdiChild).lblDcStatus.Text = "Status: Success"
                Else
                    CObj(MainForm.ActiveMdiChild).lblDcStatus.Text = "Status: " & CObj(MainForm.ActiveMdiChild).ReportStatus
                End If

                If InStr(.Tag, "F") Then
                    CObj(MainForm.ActiveMdiChild).lblFiltered.text = "Filter: Applied"
                Else
                    CObj(MainForm.ActiveMdiChild).lblFiltered.text = "Filter: Not Applied"
                End If
                CObj(MainForm.ActiveMdiChild).lblGenerate.text = "Generated on: " & CObj(MainForm.ActiveMdiChild).ReportDate
            End If
        End With
    End Sub
    ''******************************************************************************
    ''** Arguments:
    ''**    IN:     AFrm, AStr_Resource
    ''**    OUT:    NA
    ''**
    ''** Called By:
    ''**
    ''** Description:
    ''** This Funtion is used to set values in data handler.
    ''**
    ''*******************************************************************************
    Sub SetDataHandler(ByRef AFrm As Object, ByVal AStr_Resource As String)
        With AFrm
            ' Points the global handler at this form and its Grd1 and clears domain and host, so a
            ' selection from an earlier form does not carry over.
            GObj_DataHandler.GFrm = AFrm
            GObj_DataHandler.GGrid = .Grd1
            GObj_DataHandler.GStr_Domain = ""
            GObj_DataHandler.GStr_Host = ""
            GObj_DataHandler.GStr_Resource = AStr_Resource
            ' Reports, power search, manager power search, comparison and vulnerability resources
            ' skip syncing the tab and tree. For all other resources the matching tab is selected,
            ' and SetNodeSel runs when the tree has a selected node.
            If GObj_DataHandler.GStr_Resource <> "Reports" And GObj_DataHandler.GStr_Resource <> POWER_SEARCH And GObj_DataHandler.GStr_Resource <> MANAGER_POWER_SEARCH And GObj_DataHandler.GStr_Resource <> "Comparison" And GObj_DataHandler.GStr_Resource <> "Vulnerabilities" Then
                SetTabSel(AFrm, AStr_Resource, False)
                If .tvwEnterprise.SelectedNode Is Nothing = False Then
                    SetNodeSel(.tvwEnterprise.SelectedNode)
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Fills Gobj_Manager_DataHandler the same way SetDataHandler fills the main handler. Only
    ''' Reports and MANAGER_POWER_SEARCH skip the tab and tree sync here, and it uses the manager
    ''' versions of the tab and node routines.
    ''' </summary>
    Sub SetDataHandlerForManager(ByRef AFrm As Object, ByVal AStr_Resource As String)
        With AFrm
            Gobj_Manager_DataHandler.GFrm = AFrm
            Gobj_Manager_DataHandler.GGrid = .Grd1
            Gobj_Manager_DataHandler.GStr_Domain = ""
            Gobj_Manager_DataHandler.GStr_Host = ""
            Gobj_Manager_DataHandler.GStr_Resource = AStr_Resource

            If Gobj_Manager_DataHandler.GStr_Resource <> "Reports" And Gobj_Manager_DataHandler.GStr_Resource <> MANAGER_POWER_SEARCH Then
                SetTabSelForManager(AFrm, AStr_Resource, False)
                If .tvwEnterprise.SelectedNode Is Nothing = False Then
                    SetNodeSelForManager(.tvwEnterprise.SelectedNode)
                End If
            End If
        End With
    End Sub
End Module
End Namespace
