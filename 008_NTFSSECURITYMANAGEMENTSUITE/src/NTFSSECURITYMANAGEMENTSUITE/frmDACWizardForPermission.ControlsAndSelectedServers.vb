' Collects the servers and domains picked in this report wizard, looks up stored credentials for
' each, and passes them to the shared _reportSelection object before closing the form.
' GetGridViewElements reads names typed into ServerGrid. CollectSelectedServers walks the domain
' and computer tree in tvwDomServers. Both build parallel arrays of servers, user names and
' passwords, and grow them with the form fields _serverCount and _domainCount as write positions.
' Each array is redimensioned to the count, so it always ends with one empty slot after the last
' filled entry.
Imports NTFSManagerFunctionalLogic.ConfigurationManagement
Imports NTFSManagerFunctionalLogic.DataHandler
Imports NTFSManagerFunctionalLogic.Display
Imports NTFSManagerFunctionalLogic.Enumerations
Imports NTFSManagerFunctionalLogic.utilities
Imports NTFSSESUITECOMMONCONTROLS
Imports NTFSSESUITECOMMONCONTROLS.ConfigurationManagement
Imports NTFSSuiteCommonFunctionalLogic.Enumerations
Imports NTFSSuiteCommonFunctionalLogic.Utilities
Imports Pelvera.NTFSSecurityManagementSuite.Common
Imports Pelvera.NTFSSecurityManagementSuite.Common.NTFSAPIDefinations

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmDACWizardForPermission
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads the grid, removes duplicates, and builds one entry per server that keeps the row's Tag
    ''' as that server's domain for credential lookup. The counters are incremented from whatever
    ''' values they already hold.
    ''' </summary>
    Public Sub GetGridViewElements()
        ' With On Error Resume Next, any statement that throws, such as a failed lookup or
        ' late-bound call, is skipped and the method carries on to the close.
        On Error Resume Next
        Dim blnIsHeader As Boolean
        Dim objIsHeader As Object = Nothing
        Dim strServerArray(0) As String
        Dim strUserName As String
        Dim strPassword As String
        Dim grouplist As New Dictionary(Of String, String)
        Dim strServerParts() As String = Nothing
        Dim strServer As Object = Nothing
        Dim strServerUname As Object = Nothing
        Dim strServerPSwd As Object = Nothing
        Dim strDomain As Object = Nothing
        Dim strDomainUname As Object = Nothing
        Dim strDomainPSwd As Object = Nothing
        Dim strDomainList As Object = Nothing
        Dim objObjectOptions As Object
        Dim dgvr As DataGridViewRow
        Dim strServerName As String
        Dim strobjServer As String

        ' Rows are collected only when the grid holds more than one row; otherwise grouplist stays
        ' empty and the arrays stay Nothing.
        If Me.ServerGrid.Rows.Count > 1 Then
            For Each dgvr In Me.ServerGrid.Rows
                If Not dgvr.Cells(0).Value = "Click here to add servers" Then

                    ' The key gets a "\\" prefix, so a row "FS01" becomes "\\FS01"; if a name
                    ' appears in two rows, only the first row's Tag is kept.
                    If Not grouplist.ContainsKey("\\" & dgvr.Cells(0).Value) Then
                        grouplist.Add("\\" & dgvr.Cells(0).Value, dgvr.Tag)
                    End If
                End If
            Next
        End If
        If grouplist.Count > 0 Then
            For Each objstring As String In grouplist.Keys
                _serverCount = _serverCount + 1
                _domainCount = _domainCount + 1
                ' ReDim Preserve to index _serverCount gives _serverCount + 1 slots while the
                ' entry goes at _serverCount - 1; after two servers the array has three slots and
                ' the last is empty.
                ReDim Preserve strServer(_serverCount)
                ' Strips the prefix, so "\\FS01" becomes "FS01". This bare name is the fallback
                ' credential key used below.
                strServerName = objstring.TrimStart("\"c)
                ReDim Preserve strServerUname(_serverCount)
                ReDim Preserve strServerPSwd(_serverCount)
                ReDim Preserve strDomainList(_domainCount)
                strUserName = String.Empty
                strPassword = String.Empty
                strobjServer = String.Empty

                strServer(_serverCount - 1) = objstring
                ' Credentials are first looked up by the row's Tag.
                grouplist.TryGetValue(objstring, strobjServer)
                NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetUserNamePasswordForDomain(strobjServer, strUserName, strPassword)
                ' If either the user name or the password came back empty, both are looked up
                ' again by the bare server name.
                If (String.IsNullOrEmpty(strUserName) Or String.IsNullOrEmpty(strPassword)) Then
                    NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetUserNamePasswordForDomain(strServerName, strUserName, strPassword)
                End If
                strServerUname(_serverCount - 1) = strUserName
                strServerPSwd(_serverCount - 1) = strPassword
                ' Every server adds one domain entry, so strDomainList lines up index for index
                ' with strServer.
                strDomainList(_domainCount - 1) = strobjServer
            Next
        End If

        ' The Reports object is held As Object, so its members are bound at run time.
        objObjectOptions = New NTFSAuditorManager.Reports
        objObjectOptions.GObj_DataHandler = NtfsSecurityReports.StartupModule.GObj_DataHandler
        ' Gives a tab key such as "Reports-Report2".
        NtfsSecurityReports.StartupModule.GObj_DataHandler.GStr_Tab = "Reports-" & _reportSelection.ReportKey
        blnIsHeader = objObjectOptions.IsCriteriaRequiredToCollect(_reportSelection.ReportKey)
        ' The counters are stored as strings.
        _reportSelection.DomainCounter = CStr(_domainCount)
        _reportSelection.ServerCounter = CStr(_serverCount)
        _reportSelection.GroupsRequired = True
        _reportSelection.DomainList = strDomainList
        _reportSelection.ServerList = strServer
        _reportSelection.GroupsList = strServerParts
        _reportSelection.IsDialogCancelled = False
        _reportSelection.DomainUserNameList = strDomainUname
        _reportSelection.DomainPasswordList = strDomainPSwd
        _reportSelection.ServerUserNameList = strServerUname
        _reportSelection.ServerPasswordList = strServerPSwd

        ' Passing 0 to the Win32 LockWindowUpdate releases any window whose drawing was locked.
        NtfsSecurityReports.ReportHelpers.LockWindowUpdate(0)

        ' Code after Close still runs, so the merge flag and cursor are updated after the form
        ' closes.
        Me.Close()

        NtfsSecurityReports.StartupModule.gblnSortColumn2 = objObjectOptions.MergeColumn2

        objObjectOptions = Nothing
        Cursor.Current = Cursors.Default
        strServer = Nothing
        strDomainList = Nothing
    End Sub
    ''' <summary>
    ''' Rebuilds the selection from the tree, starting the counters at zero. Checked domain nodes
    ''' are expanded according to the report key and the AD enumeration mode. Under unchecked or
    ''' errored domains, individually checked computers are gathered through
    ''' GetSelectedServersInTreeView.
    ''' </summary>
    Private Sub CollectSelectedServers()
        On Error Resume Next

        Dim objObjectOptions As Object
        Dim tvnNode As TreeNode
        Dim tvnChildNode As TreeNode
        Dim strUserName As String
        Dim strPassword As String
        Dim ss As Object = Nothing
        Dim ss1 As Object = Nothing
        Dim objIsHeader As Object = Nothing
        Dim strServerArray(0) As String
        Dim strServerName As String
        Dim strServer1 As String
        Dim strDomainName As String
        Dim strServerParts() As String = Nothing
        Dim strServer As Object = Nothing
        Dim strServerUname As Object = Nothing
        Dim strServerPSwd As Object = Nothing
        Dim strDomainList As Object = Nothing
        Dim strDomainUname As Object = Nothing
        Dim strDomainPSwd As Object = Nothing
        Dim grouplist As New Dictionary(Of String, String)
        Dim strTempUserName As String
        Dim strTempPassword As String
        Dim objtempString1 As String
        Dim objString As String
        Dim objtempString As String

        Me.Refresh()
        objObjectOptions = New NTFSAuditorManager.Reports
        objObjectOptions.GObj_DataHandler = NtfsSecurityReports.StartupModule.GObj_DataHandler
        NtfsSecurityReports.StartupModule.GObj_DataHandler.GStr_Tab = "Reports-" & _reportSelection.ReportKey
        _domainCount = 0
        _serverCount = 0
        ' Each array starts with a single empty slot, so none of them is Nothing even if nothing
        ' is selected.
        ReDim Preserve strServer(_serverCount)
        ReDim Preserve strDomainList(_domainCount)
        ReDim Preserve strDomainUname(_domainCount)
        ReDim Preserve strDomainPSwd(_domainCount)
        ReDim Preserve strServerUname(_serverCount)
        ReDim Preserve strServerPSwd(_serverCount)

        tvnNode = tvwDomServers.Nodes(0)
        Dim cntr As Short = 0
        Dim cntr1 As Short = 0

        ' Walks the top-level nodes through NextNode until it runs past the last sibling.
        Do Until tvnNode Is Nothing
            tvnChildNode = tvnNode.FirstNode
            ' A checked domain without the "domainerror" image is treated as a whole domain. Only
            ' unchecked or errored domains have their child computers examined.
            If tvnNode.Checked = True And Not tvnNode.ImageKey = "domainerror" Then
                ' For Report1 and Report4, a checked domain adds nothing, and its children are not
                ' visited.
                If (_reportSelection.ReportKey = "Report1" Or _reportSelection.ReportKey = "Report4") Then

                Else
                    ' In NTFS domain enumeration mode, only the domain name and its credentials
                    ' are recorded; its machines are not listed as servers.
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.NTFS_DOMAIN_ENUMERATION Then
                        _domainCount = _domainCount + 1
                        ReDim Preserve strDomainList(_domainCount)
                        ReDim Preserve strDomainUname(_domainCount)
                        ReDim Preserve strDomainPSwd(_domainCount)
                        strUserName = String.Empty
                        strPassword = String.Empty
                        strDomainList(_domainCount - 1) = tvnNode.Text
                        cntr1 = cntr1 + 1

                        NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetUserNamePasswordForDomain(tvnNode.Text, strUserName, strPassword)
                        strDomainUname(_domainCount - 1) = strUserName
                        strDomainPSwd(_domainCount - 1) = strPassword
                    ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration Then
                        Dim strallDomainMachines As New Dictionary(Of String, String)
                        ' ShowStatusForAllDomains is called with the domain, and then the
                        ' dictionary is taken from DomainMachines. It maps each machine name to
                        ' its domain name.
                        NTFSSecurityManagementSuiteCommon.ADConnectionManager.ShowStatusForAllDomains(tvnNode.Text, strallDomainMachines)
                        strallDomainMachines = NTFSSecurityManagementSuiteCommon.ADConnectionManager.DomainMachines
                        ' For Report2, 3, 5, 6 and 7, an AD-mode domain adds nothing. Other
                        ' reports add one domain slot and one server per machine.
                        If Not (_reportSelection.ReportKey = "Report2" Or _reportSelection.ReportKey = "Report3" Or _reportSelection.ReportKey = "Report5" Or _reportSelection.ReportKey = "Report6" Or _reportSelection.ReportKey = "Report7") Then
                            _domainCount = _domainCount + 1
                            ReDim Preserve strDomainList(_domainCount)
                            ReDim Preserve strDomainUname(_domainCount)
                            ReDim Preserve strDomainPSwd(_domainCount)
                            For Each objtempString1 In strallDomainMachines.Keys
                                _serverCount = _serverCount + 1
                                ReDim Preserve strServer(_serverCount)
                                ReDim Preserve strServerUname(_serverCount)
                                ReDim Preserve strServerPSwd(_serverCount)

                                strServerName = String.Empty
                                strDomainName = String.Empty
                                strServer1 = String.Empty

                                ' A machine "PC7" is stored as "\\PC7".
                                strServer(_serverCount - 1) = "\\" & objtempString1
                                strallDomainMachines.TryGetValue(objtempString1, strDomainName)
                                ' The same domain slot is rewritten for every machine of this
                                ' node, so the domain appears once.
                                strDomainList(_domainCount - 1) = tvnNode.Text

                                ' Credentials are looked up by the machine's domain, and
                                ' strServerName and strServer1 receive the user name and password.
                                NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetUserNamePasswordForDomain(strDomainName, strServerName, strServer1)

                                strServerUname(_serverCount - 1) = strServerName
                                strServerPSwd(_serverCount - 1) = strServer1
                            Next
                        End If
                    End If
                End If
            Else
                Do Until tvnChildNode Is Nothing
                    If tvnChildNode.Checked = True And Not tvnChildNode.ImageKey = "computererror" Then
                        ' Checked computers that are not marked "computererror" are added to
                        ' grouplist, which maps each server to the key used for its credential
                        ' lookup.
                        GetSelectedServersInTreeView(tvnChildNode, grouplist)
                    End If
                    tvnChildNode = tvnChildNode.NextNode
                Loop
            End If
            tvnNode = tvnNode.NextNode
        Loop

        ' Entries from grouplist are appended after any servers added from whole domains. Each key
        ' is used as the server name exactly as stored, and each value is the credential lookup
        ' key.
        If grouplist.Count > 0 Then
            For Each objtempString In grouplist.Keys
                _serverCount = _serverCount + 1
                ReDim Preserve strServer(_serverCount)
                ReDim Preserve strServerUname(_serverCount)
                ReDim Preserve strServerPSwd(_serverCount)

                strTempUserName = String.Empty
                strTempPassword = String.Empty
                objString = String.Empty

                strServer(_serverCount - 1) = objtempString
                grouplist.TryGetValue(objtempString, objString)
                NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetUserNamePasswordForDomain(objString, strTempUserName, strTempPassword)
                strServerUname(_serverCount - 1) = strTempUserName
                strServerPSwd(_serverCount - 1) = strTempPassword
            Next
        End If
        ' The two branches differ only in GroupsRequired. True is set only when strServerParts
        ' exists and its entry at cntr is not empty.
        If strServerParts IsNot Nothing AndAlso strServerParts(cntr) <> "" Then
            _reportSelection.DomainCounter = CStr(_domainCount)
            _reportSelection.ServerCounter = CStr(_serverCount)
            _reportSelection.GroupsRequired = True
            _reportSelection.DomainList = strDomainList
            _reportSelection.ServerList = strServer
            _reportSelection.GroupsList = strServerParts

            _reportSelection.IsDialogCancelled = False
            _reportSelection.DomainUserNameList = strDomainUname
            _reportSelection.DomainPasswordList = strDomainPSwd
            _reportSelection.ServerUserNameList = strServerUname
            _reportSelection.ServerPasswordList = strServerPSwd

            NtfsSecurityReports.ReportHelpers.LockWindowUpdate(0)

            Me.Close()

        Else
            _reportSelection.DomainCounter = CStr(_domainCount)
            _reportSelection.ServerCounter = CStr(_serverCount)
            _reportSelection.DomainUserNameList = strDomainUname
            _reportSelection.DomainPasswordList = strDomainPSwd
            _reportSelection.ServerUserNameList = strServerUname
            _reportSelection.ServerPasswordList = strServerPSwd

            ' Without group parts, the report is told that no groups need collecting.
            _reportSelection.GroupsRequired = False
            _reportSelection.DomainList = strDomainList
            _reportSelection.ServerList = strServer
            _reportSelection.GroupsList = strServerParts
            _reportSelection.IsDialogCancelled = False

            NtfsSecurityReports.ReportHelpers.LockWindowUpdate(0)

            Me.Close()
        End If

        ' The merge flag is copied into the global after the form has been closed.
        NtfsSecurityReports.StartupModule.gblnSortColumn2 = objObjectOptions.MergeColumn2

        objObjectOptions = Nothing
        Cursor.Current = Cursors.Default
        ' Clearing these locals only drops this method's references; _reportSelection keeps
        ' whatever it was given.
        strServer = Nothing
        strDomainList = Nothing
    End Sub
End Class
End Namespace
