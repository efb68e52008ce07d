' Refreshes one report in the active enterprise window. It first checks whether a stored report
' exists for the selected host or domain. It then may ask the user for scan options, and either
' runs a new collection through a late-bound collector object or reloads the stored collection
' date. Last, it fills the form's grid from the collector's query. The shared GObj_DataHandler
' carries the current resource, tab, host, domain and target form through every step.
' SetDomain_Host is called before each query that reads GStr_Host or GStr_Domain, and outcome
' letters are appended to the form's Tag.
Imports NTFSSecurityManagementSuiteCommon

Namespace NtfsSecurityReports
Partial Module ReportHelpers


    ''' <summary>
    ''' ABForced and ShowDialog are passed by value and reused as working flags. ReportGenerated and
    ''' ReportStatus are the only results handed back to the caller, and they hold the stored or
    ''' newly collected report date and status.
    ''' </summary>
    Public Sub ShowReport(ABForced As Boolean, ShowDialog As Boolean, ByRef ReportGenerated As String, ByRef ReportStatus As String)
        ' Any failing statement, such as a late-bound member call or a database query, is skipped
        ' and execution resumes at the next statement. A broken step therefore leaves variables at
        ' whatever value they last held instead of ending the refresh.
        On Error Resume Next
        Dim DoCollect As Boolean
        Dim Ok As Boolean
        Dim ServersApplyFilter As Short
        Dim TmpStr As String = ""
        Dim Nom As String = ""
        Dim TName As String
        Dim HostSv As String = ""
        Dim ConnInfo As Object = Nothing
        Dim ScnPrfl As String = ""
        Dim ConMGR As String
        Dim DomainName As String
        Dim ARKObject As Object
        Dim objDataHandler As NTFSAuditorManager.DataHandler = GObj_DataHandler
        ' Both guards return before anything is changed when there is no target form or no active
        ' MDI child.
        If objDataHandler.GFrm Is Nothing Then Exit Sub
        If My.Forms.MainForm.ActiveMdiChild Is Nothing Then Exit Sub
        Dim intFormHandle As Integer
        ' Dropping all columns empties the grid, so the previous report does not stay visible
        ' while the new one is collected.
        objDataHandler.GFrm.Grd1.ColumnCount = 0
        objDataHandler.GFrm.Grd1.Refresh()
        ' Kept for the Policies collector, which receives the form handle as its last argument.
        intFormHandle = objDataHandler.GFrm.Handle.ToInt32
        ' The stored-report check runs only when the caller did not already ask for the options
        ' dialog, and only for these five tabs.
        If ShowDialog = False And (objDataHandler.GStr_Tab = "Resources-Folders" Or objDataHandler.GStr_Tab = "Resources-Files" Or objDataHandler.GStr_Tab = "Domains-Summary" Or objDataHandler.GStr_Tab = "Domains-Shares" Or objDataHandler.GStr_Tab = "Domains-Applications") Then
            ' Nodes drawn with an error icon skip the check, so ShowDialog stays False and no
            ' options dialog opens for them.
            If Not (CObj(My.Forms.MainForm.ActiveMdiChild).tvwEnterprise.SelectedNode.ImageKey = "domainerror" Or CObj(My.Forms.MainForm.ActiveMdiChild).tvwEnterprise.SelectedNode.ImageKey = "computererror") Then
                If objDataHandler.GStr_Tab = "Resources-Folders" Then
                    Dim SQLStr1 As String = String.Empty
                    Dim SQLStr2 As String = String.Empty
                    'Set GObj_DataHandler....

                    SetDomain_Host(CObj(My.Forms.MainForm.ActiveMdiChild).tvwEnterprise, objDataHandler.GStr_Resource)
                    ' SQLStr1 only tests whether a status row exists, while SQLStr2 also fetches
                    ' the report date. Src is the host in UNC form, so host SRV01 is matched as
                    ' "\\SRV01".
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        SQLStr1 = "Select ReportStatus from tblStatus Where Src=" & Quotes("\\" & objDataHandler.GStr_Host) & " And ReportName = " & Quotes("Folders")
                        SQLStr2 = "Select ReportStatus,ReportDate from tblStatus Where Src=" & Quotes("\\" & objDataHandler.GStr_Host) & " And ReportName = " & Quotes("Folders")
                    Else
                        SQLStr1 = "Select ReportStatus from [" & ADConnectionManager.GetSQLTablesName & "ResourcetblStatus] Where Src=" & Quotes("\\" & objDataHandler.GStr_Host) & " And ReportName = " & Quotes("Folders")
                        SQLStr2 = "Select ReportStatus,ReportDate from [" & ADConnectionManager.GetSQLTablesName & "ResourcetblStatus] Where Src=" & Quotes("\\" & objDataHandler.GStr_Host) & " And ReportName = " & Quotes("Folders")
                    End If
                    ' No status row means nothing was ever collected, so ShowDialog becomes True
                    ' and the scan dialog opens below. Access uses the resource's own database
                    ' file, and SQL Server uses the single shared database.
                    ShowDialog = Not HasData(SQLStr1, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, objDataHandler.DbName("Resources"), objDataHandler.SingleSQLDbName("Resources")))
                    If ShowDialog = False Then
                        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                            ' Copies the stored status and date into the ByRef outputs before
                            ' MakeForcedRefresh is given that date together with the dialog and
                            ' forced flags.
                            GetReportStatusWithTableName(SQLStr2, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, objDataHandler.DbName("Resources"), objDataHandler.SingleSQLDbName("Resources")), ReportGenerated, ReportStatus)
                        Else
                            GetReportStatusWithTableName(SQLStr2, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, objDataHandler.DbName("Resources"), objDataHandler.SingleSQLDbName("Resources")), ReportGenerated, ReportStatus)
                        End If
                        MakeForcedRefresh(ReportGenerated, ShowDialog, ABForced)
                    End If
                ElseIf objDataHandler.GStr_Tab = "Resources-Files" Then
                    Dim SQLStr1 As String = String.Empty
                    Dim SQLStr2 As String = String.Empty
                    'Set GObj_DataHandler....

                    SetDomain_Host(CObj(My.Forms.MainForm.ActiveMdiChild).tvwEnterprise, objDataHandler.GStr_Resource)
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ' Same lookup as for folders, but keyed by the report name "Files".
                        SQLStr1 = "Select ReportStatus from tblStatus Where Src=" & Quotes("\\" & objDataHandler.GStr_Host) & " And ReportName = " & Quotes("Files")
                        SQLStr2 = "Select ReportStatus,ReportDate from tblStatus Where Src=" & Quotes("\\" & objDataHandler.GStr_Host) & " And ReportName = " & Quotes("Files")
                    Else
                        SQLStr1 = "Select ReportStatus from [" & ADConnectionManager.GetSQLTablesName & "ResourcetblStatus] Where Src=" & Quotes("\\" & objDataHandler.GStr_Host) & " And ReportName = " & Quotes("Files")
                        SQLStr2 = "Select ReportStatus,ReportDate from [" & ADConnectionManager.GetSQLTablesName & "ResourcetblStatus] Where Src=" & Quotes("\\" & objDataHandler.GStr_Host) & " And ReportName = " & Quotes("Files")
                    End If
                    ShowDialog = Not HasData(SQLStr1, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, objDataHandler.DbName("Resources"), objDataHandler.SingleSQLDbName("Resources")))
                    If ShowDialog = False Then
                        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                            GetReportStatusWithTableName(SQLStr2, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, objDataHandler.DbName("Resources"), objDataHandler.SingleSQLDbName("Resources")), ReportGenerated, ReportStatus)
                        Else
                            GetReportStatusWithTableName(SQLStr2, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, objDataHandler.DbName("Resources"), objDataHandler.SingleSQLDbName("Resources")), ReportGenerated, ReportStatus)
                        End If
                        MakeForcedRefresh(ReportGenerated, ShowDialog, ABForced)
                    End If
                ElseIf objDataHandler.GStr_Tab = "Domains-Summary" Or objDataHandler.GStr_Tab = "Domains-Shares" Or objDataHandler.GStr_Tab = "Domains-Applications" Then
                    Dim TmpStrMe As String
                    Dim SQLStr1 As String
                    Dim SQLStr2 As String
                    'Set GObj_DataHandler....

                    SetDomain_Host(CObj(My.Forms.MainForm.ActiveMdiChild).tvwEnterprise, objDataHandler.GStr_Resource)
                    ' Takes the text after the dash as the report name, so "Domains-Shares" gives
                    ' "Shares".
                    TmpStrMe = Mid$(objDataHandler.GStr_Tab, InStr(objDataHandler.GStr_Tab, "-") + 1)
                    SQLStr1 = String.Empty
                    SQLStr2 = String.Empty
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ' Domain reports are keyed by the plain domain name, not by a UNC host
                        ' path.
                        SQLStr1 = "Select ReportStatus from tblStatus Where Src=" & Quotes(objDataHandler.GStr_Domain) & " And ReportName = " & Quotes(TmpStrMe)
                        SQLStr2 = "Select ReportStatus,ReportDate from tblStatus Where Src=" & Quotes(objDataHandler.GStr_Domain) & " And ReportName = " & Quotes(TmpStrMe)
                    ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                        ' On SQL Server, domain status rows live in the prefixed
                        ' StandardDomtblStatus table.
                        SQLStr1 = "Select ReportStatus from [" & ADConnectionManager.GetSQLTablesName & "StandardDomtblStatus] Where Src=" & Quotes(objDataHandler.GStr_Domain) & " And ReportName = " & Quotes(TmpStrMe)
                        SQLStr2 = "Select ReportStatus,ReportDate from [" & ADConnectionManager.GetSQLTablesName & "StandardDomtblStatus] Where Src=" & Quotes(objDataHandler.GStr_Domain) & " And ReportName = " & Quotes(TmpStrMe)
                    End If
                    ShowDialog = Not HasData(SQLStr1, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, objDataHandler.DbName("Domains"), objDataHandler.SingleSQLDbName("Domains")))
                    If ShowDialog = False Then
                        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                            GetReportStatusWithTableName(SQLStr2, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, objDataHandler.DbName("Domains"), objDataHandler.SingleSQLDbName("Domains")), ReportGenerated, ReportStatus)
                        Else
                            GetReportStatusWithTableName(SQLStr2, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, objDataHandler.DbName("Domains"), objDataHandler.SingleSQLDbName("Domains")), ReportGenerated, ReportStatus)
                        End If
                        MakeForcedRefresh(ReportGenerated, ShowDialog, ABForced)
                    End If
                ElseIf objDataHandler.GStr_Resource = "EnvironmentInfos" Then
                    Dim TmpStrMe As String
                    Dim SQLStr1 As String
                    Dim DBN As String
                    'Set GObj_DataHandler....

                    SetDomain_Host(CObj(My.Forms.MainForm.ActiveMdiChild).tvwEnterprise, objDataHandler.GStr_Resource)
                    TmpStrMe = Mid$(objDataHandler.GStr_Tab, InStr(objDataHandler.GStr_Tab, "-") + 1)
                    SQLStr1 = "Select ReportStatus from [tblStatus] Where Src=" & Quotes(objDataHandler.GStr_Domain) & " And ReportName = " & Quotes(TmpStrMe)
                    DBN = IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, objDataHandler.DbName(objDataHandler.GStr_Resource), objDataHandler.SingleSQLDbName(objDataHandler.GStr_Resource))
                    ShowDialog = Not HasData(SQLStr1, DBN)
                End If
            End If
        End If
        ' Events and EnvironmentInfos open no dialog here, so DoCollect stays False for them.
        If objDataHandler.GStr_Resource = "Events" And ShowDialog = True Then
        ElseIf objDataHandler.GStr_Resource = "Resources" And ShowDialog = True Then
            If objDataHandler.GStr_Tab = "Resources-Folders" Or objDataHandler.GStr_Tab = "Resources-Files" Then
                ' The resource dialog is told whether folders or files are being scanned and which
                ' custom domain applies.
                Dim countOf As ResourceSelectionDialog = New ResourceSelectionDialog
                If objDataHandler.GStr_Tab = "Resources-Folders" Then
                    countOf.objectType = NTFSSecurityManagementSuiteCommon.mVariables.ObjectTypeEnum.ObjectTypeFolders
                ElseIf objDataHandler.GStr_Tab = "Resources-Files" Then
                    countOf.objectType = NTFSSecurityManagementSuiteCommon.mVariables.ObjectTypeEnum.ObjectTypeFiles
                End If
                countOf.DomainName = objDataHandler.GstrCustomDomainName
                ' Freezes redrawing of the report form while the modal dialog is up.
                ' LockWindowUpdate(0) releases it.
                LockWindowUpdate(objDataHandler.GFrm.Handle.ToInt32)
                countOf.ShowDialog(My.Forms.MainForm)
                countOf = Nothing
                LockWindowUpdate(0)
                objDataHandler.GFrm.Refresh()
                ' DoCollect is set only here and in the Domains branch. In every other case it
                ' stays False, and the stored report is reloaded instead of collected.
                DoCollect = Not objDataHandler.GFrm.IsCancelled
                ABForced = Not objDataHandler.GFrm.IsCancelled
            End If
        ElseIf objDataHandler.GStr_Resource = "Domains" And ShowDialog = True Then
            If objDataHandler.GStr_Tab = "Domains-Summary" Or objDataHandler.GStr_Tab = "Domains-Shares" Or objDataHandler.GStr_Tab = "Domains-Applications" Then
                LockWindowUpdate(My.Forms.MainForm.ActiveMdiChild.Handle.ToInt32)
                ' The host selection dialog stores its choices on the report form, which are read
                ' back right after it closes.
                My.Forms.frmSelectHosts.ShowDialog()
                My.Forms.frmSelectHosts = Nothing
                LockWindowUpdate(0)
                My.Forms.frmSelectHosts = Nothing
                ' ScanOption becomes the server filter for Collect. A value of 0 can be turned
                ' into 1 further down once a full-domain computer list has been saved.
                ServersApplyFilter = objDataHandler.GFrm.ScanOption
                ScnPrfl = objDataHandler.GFrm.ScanProfileName
                objDataHandler.GFrm.Refresh()
                DoCollect = Not objDataHandler.GFrm.IsCancelled
                ABForced = Not objDataHandler.GFrm.IsCancelled
            End If
        ElseIf objDataHandler.GStr_Resource = "EnvironmentInfos" And ShowDialog = True Then
        End If
        ' For a node named CONTOSO without the greencomputer icon, the status bar reads
        ' "Collecting data for 'CONTOSO' Domain...".
        My.Forms.MainForm.msg.Text = "Collecting data for '" & CObj(My.Forms.MainForm.ActiveMdiChild).tvwEnterprise.SelectedNode.Text & "'" & IIf(CObj(My.Forms.MainForm.ActiveMdiChild).tvwEnterprise.SelectedNode.ImageKey = "greencomputer", " Server", " Domain") & "...     "
        ' Redraw stays frozen during collection and is released after the collector returns.
        LockWindowUpdate(objDataHandler.GFrm.Handle.ToInt32)
        Cursor.Current = Cursors.WaitCursor
        Dim val_fin As Boolean = False
        Application.DoEvents()
        ' val_fin is set to False just above, so the Else branch always runs.
        If val_fin Then
        Else
            DomainName = IIf(Len(objDataHandler.GStr_Domain) = 0, objDataHandler.GStr_Host, objDataHandler.GStr_Domain)
            ' Drops the resource's last character to name the collector, so "Resources" gives
            ' "Resource" and "Domains" gives "Domain".
            TName = Left(objDataHandler.GStr_Resource, Len(objDataHandler.GStr_Resource) - 1)
            ' The C, V and F outcome letters are stripped so that they can be set again from this
            ' run's result. The binary compare removes only uppercase letters.
            objDataHandler.GFrm.Tag = Replace(objDataHandler.GFrm.Tag, "C", "", 1, , vbBinaryCompare)
            objDataHandler.GFrm.Tag = Replace(objDataHandler.GFrm.Tag, "V", "", 1, , vbBinaryCompare)
            objDataHandler.GFrm.Tag = Replace(objDataHandler.GFrm.Tag, "F", "", 1, , vbBinaryCompare)
            ' The collector is late bound, so every member used on ARKObject below is resolved at
            ' run time.
            ARKObject = CreateObjectForARKManager(TName)
            SetDomain_Host(CObj(My.Forms.MainForm.ActiveMdiChild).tvwEnterprise, objDataHandler.GStr_Resource)
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ' On SQL Server a table timestamp is set for the resource before the collector
                ' gets the shared handler.
                GObj_DataHandler.Gstr_TableTimeStamp = SetTimeStamp(objDataHandler.GStr_Resource)
            End If
            ' The collector works against the same data handler instance, including its host,
            ' domain and target form.
            ARKObject.GObj_DataHandler = GObj_DataHandler
            If objDataHandler.GStr_Resource = "Events" Then
            ElseIf objDataHandler.GStr_Resource = "Registrys" Then
            ElseIf objDataHandler.GStr_Resource = "Resources" And (objDataHandler.GStr_Tab = "Resources-Folders" Or objDataHandler.GStr_Tab = "Resources-Files") Then
                ' Scan options chosen in the resource dialog are read from the form and copied
                ' both to the collector and to domain.
                ARKObject.ListOfShares = objDataHandler.GFrm.ListOfShares
                ARKObject.ListOption = objDataHandler.GFrm.ListOption
                ARKObject.ListWhat = objDataHandler.GFrm.ListWhat
                ARKObject.Enumerate = objDataHandler.GFrm.Enumerate
                ARKObject.SubFolderLevel = objDataHandler.GFrm.SubFolderLevel
                ARKObject.HideIdenticalPermissions = objDataHandler.GFrm.HideIdenticalPermissions
                domain.ListOfShares = objDataHandler.GFrm.ListOfShares
                domain.ListOption = objDataHandler.GFrm.ListOption
                domain.ListWhat = objDataHandler.GFrm.ListWhat
                domain.Enumerate = objDataHandler.GFrm.Enumerate
                domain.SubFolderLevel = objDataHandler.GFrm.SubFolderLevel
                domain.HideIdenticalPermissions = objDataHandler.GFrm.HideIdenticalPermissions
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    ' On SQL Server the timestamp used by the collector is overridden with the
                    ' fixed value "Resource".
                    ARKObject.Gstr_TableTimeStamp = "Resource"
                End If
                ' Ok starts True, so the grid is filled from stored data even when no collection
                ' runs.
                Ok = True
                If DoCollect Then
                    Ok = ARKObject.Collect(TmpStr, ABForced, ReportGenerated)
                Else
                    ' Without a collection, only the stored collection date and status are loaded
                    ' into the ByRef outputs.
                    GetReportCollectionDate(objDataHandler.GStr_Tab, ReportGenerated, ReportStatus)
                End If
            ElseIf (objDataHandler.GStr_Resource = "Domains" And (objDataHandler.GStr_Tab = "Domains-Summary" Or objDataHandler.GStr_Tab = "Domains-Shares" Or objDataHandler.GStr_Tab = "Domains-Applications")) Then
                ARKObject.ConnectionMGRObject = NTFSSecurityManagementSuiteCommon.mVariables.gobjConnectionMGR
                ConMGR = GObj_DataHandler.GStr_Domain
                ' Uses the saved connection credentials for the domain when there are any.
                ' Otherwise the collector gets Nothing for both user name and password.
                If NTFSSecurityManagementSuiteCommon.mVariables.gobjConnectionMGR.GetConnectionObject(ConMGR, ConnInfo) Then
                    ARKObject.ConnectAsUserName = ConnInfo.GetInfo(NTFSSecurityManagementSuiteCommon.mVariables.ConMGRPropertyEnum.ConMGRPropertyUserName)
                    ARKObject.ConnectAsUserPassword = ConnInfo.GetInfo(NTFSSecurityManagementSuiteCommon.mVariables.ConMGRPropertyEnum.ConMGRPropertyPassword)
                    ConnInfo = Nothing
                Else
                    ARKObject.ConnectAsUserName = Nothing
                    ARKObject.ConnectAsUserPassword = Nothing
                End If
                Ok = True
                ARKObject.BackEndDatabase = ADConnectionManager.BackEndDatabase
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    ARKObject.Gstr_TableTimeStamp = "StandardDom"
                End If
                ' In enumeration mode 1 with filter 0, the domain's whole computer list is saved
                ' first. The filter is then set to 1 so Collect works from that saved list.
                If ADConnectionManager.EnumerationMode = 1 Then
                    If ServersApplyFilter = 0 Then
                        If objDataHandler.GStr_Tab <> "Domains-Trust" Then
                            If Not objDataHandler.GFrm.IsCancelled Then
                                If DoCollect Then
                                    ADConnectionManager.SaveComputerListForADEntireDomainScan(ConMGR, objDataHandler.DbName(objDataHandler.GStr_Resource), GObj_DataHandler.SingleSQLDbName(objDataHandler.GStr_Resource))
                                    ServersApplyFilter = 1
                                End If
                            End If
                        End If
                    End If
                End If
                ARKObject.EnumMode = ADConnectionManager.EnumerationMode
                Ok = True
                If DoCollect Then
                    Dim myGroup As String = String.Empty
                    Dim myLogin As String = String.Empty
                    ' The group and login for the domain are fetched into locals and passed as the
                    ' first two Collect arguments.
                    ADConnectionManager.GetUserNamePasswordForDomain(ConMGR, myGroup, myLogin)
                    Ok = ARKObject.Collect(myGroup, myLogin, TmpStr, ABForced, ServersApplyFilter, ScnPrfl, ReportGenerated)
                Else
                    GetReportCollectionDate(objDataHandler.GStr_Tab, ReportGenerated, ReportStatus)
                End If
                ' This runs when the user cancelled the host dialog and nothing was collected.
                If Not DoCollect AndAlso objDataHandler.GFrm.IsCancelled Then
                    Dim SaTableName As String = String.Empty
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                        ' On SQL Server the table name adds "MainDB" to the prefix. With Access it
                        ' stays empty.
                        SaTableName = ADConnectionManager.GetSQLTablesName & "MainDB"
                    End If
                    If ADConnectionManager.EnumerationMode = 1 Then
                        ' Single quotes in the domain name are doubled, so O'Brien becomes
                        ' O''Brien inside the literal.
                        Dim SQLget As String = "Select * from [" & ADConnectionManager.GetSQLTablesName & SaTableName & "tblADServers] where [Domain Name]='" & Replace(ConMGR, "'", "''") & "'"
                        Dim SqlResults As String = "NTFSSAMain.lst"
                        ' With Access the server list is read from the NTFSSAMain.lst file in the
                        ' current path. With SQL Server it is read from the configured database.
                        Dim DBB As String = IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, CurrentPath(SqlResults, True), ADConnectionManager.GetSQLDBName)
                        ' If servers are already listed for the domain, the stored report is kept
                        ' as it is.
                        If HasData(SQLget, DBB) Then
                        Else
                            If objDataHandler.GStr_Tab <> "Domains-Trust" Then
                                ' With no servers listed, the domain's rows are removed from every
                                ' table GetTables returns for this tab.
                                For i As Integer = 0 To UBound(GetTables(objDataHandler.GStr_Tab))
                                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                                        DeleteTableRows(GetTables(objDataHandler.GStr_Tab)(i), objDataHandler.DbName("."), "[Domain Name]=" & Quotes(objDataHandler.GStr_Domain))
                                    Else
                                        ZapSQLTable(GetTables(objDataHandler.GStr_Tab)(i), objDataHandler.SingleSQLDbName("."), "[Domain Name]=" & Quotes(objDataHandler.GStr_Domain))
                                    End If
                                Next i
                                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                                    ' Deleting the status row keyed by CollectionKey means the
                                    ' next HasData check can find no row, which sends the user
                                    ' back to the dialog.
                                    DeleteTableRows("tblStatus", objDataHandler.DbName("."), "Src=" & Quotes(objDataHandler.GStr_Domain) & " And ReportName=" & Quotes(objDataHandler.CollectionKey()))
                                Else
                                    ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName & objDataHandler.GetTableResName(".") & "tblStatus]", objDataHandler.SingleSQLDbName("."), "Src=" & Quotes(objDataHandler.GStr_Domain) & " And ReportName=" & Quotes(objDataHandler.CollectionKey()))
                                End If
                            End If
                        End If
                    End If
                End If
            ElseIf objDataHandler.GStr_Resource = "Policies" Then
                ' The Policies collector is the only one that receives the form handle.
                Ok = ARKObject.Collect(TmpStr, ABForced, intFormHandle)
            Else
                Dim libs As String = String.Empty
                Ok = ARKObject.Collect(TmpStr, ABForced, ReportGenerated)
            End If
            ' Redraw is released before the form is brought forward, so the refreshed grid is
            ' painted.
            LockWindowUpdate(0)
            objDataHandler.GFrm.BringToFront()
            objDataHandler.GFrm.Refresh()
            Application.DoEvents()
            ' When Ok is False the grid stays empty, but the form is still re-enabled and still
            ' receives ReportDate below.
            If (Ok) Then
                ' Canceled and Done are recorded as C or D only for tabs outside these four.
                If Not (objDataHandler.GStr_Tab = "Resources-Folders" Or objDataHandler.GStr_Tab = "Domains-Summary" Or objDataHandler.GStr_Tab = "Resources-Files" Or objDataHandler.GStr_Resource = "EnvironmentInfos") Then
                    If TmpStr = "Canceled" Then objDataHandler.GFrm.Tag = objDataHandler.GFrm.Tag & "C"
                    If TmpStr = "Done" Then objDataHandler.GFrm.Tag = objDataHandler.GFrm.Tag & "D"
                End If
                ' V marks a customized report and F marks a filtered one. Both letters were
                ' stripped at the start of this run.
                If (ARKObject.IsCustomized) Then objDataHandler.GFrm.Tag = objDataHandler.GFrm.Tag & "V"
                If (ARKObject.IsFiltered) Then objDataHandler.GFrm.Tag = objDataHandler.GFrm.Tag & "F"
                If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                    ' The grid is filled with the collector's own query against the main database
                    ' of the active backend.
                    FillDGrid(objDataHandler.GGrid, ARKObject.Query, objDataHandler.DbName("."), "", False, True)
                Else
                    If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer) Then
                        FillDGridSQL(objDataHandler.GGrid, ARKObject.Query, objDataHandler.SingleSQLDbName("."), "", False, True)
                    End If
                End If
                ' Keeping the query, database name and date on the form lets later report viewing
                ' repeat the same query.
                objDataHandler.GFrm.ReportViewerSQLQuery = ARKObject.Query
                objDataHandler.GFrm.ReportDBName = IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, GObj_DataHandler.DbName("."), GObj_DataHandler.SingleSQLDbName("."))
                objDataHandler.GFrm.ReportDate = ReportGenerated
            End If
            ' The handler link is cleared before the collector is released.
            ARKObject.GObj_DataHandler = Nothing
            ARKObject = Nothing
            objDataHandler.GFrm.Enabled = True
            ' ReportDate is set again outside the Ok check, so the form always carries the date
            ' that goes back to the caller.
            objDataHandler.GFrm.ReportDate = ReportGenerated
            If objDataHandler.GStr_Resource = "Events" Then
                objDataHandler.GStr_Host = HostSv
            End If
            Cursor.Current = Cursors.Default
            ' The cursor is restored before SetStatus runs.
            SetStatus()
            objDataHandler = Nothing
        End If
        LockWindowUpdate(0)
        GObj_DataHandler.GStr_Host = HostSv
    End Sub

End Module
End Namespace
