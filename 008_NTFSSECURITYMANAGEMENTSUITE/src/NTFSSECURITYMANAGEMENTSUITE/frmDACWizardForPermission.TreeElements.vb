' Collects the domains and servers picked in the wizard's tree view, with a user name and password
' for each entry, and stores them on _reportSelection before closing the form. GetTreeElements
' takes one of three paths, chosen by the option buttons: helper calls, a walk over checked tree
' nodes, or a walk over every top-level domain node. ADConnectionManager.EnumerationMode and the
' report key decide which entries each path adds. Every path grows parallel arrays against a
' shared counter, so a name and its credentials sit at the same index. GetAllInDomainServersFormat
' expands a single domain into its machines for the full-domain walk.
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmDACWizardForPermission
    Inherits System.Windows.Forms.Form

#Region " Variable Declarations "
#End Region

#Region " User defined functions "

    ''' <summary>
    ''' Builds the domain list, server list and credential lists for the selected report, hands them
    ''' to _reportSelection, and closes the form. Each array grows by one pattern: increment the
    ''' counter, ReDim Preserve to the new counter, then write at counter minus one. With a count of
    ''' 0, the first add sets the counter to 1, resizes to two slots (indexes 0 and 1) and writes
    ''' index 0. Each array therefore keeps one empty trailing slot beyond the count.
    ''' </summary>
    Public Sub GetTreeElements()
        ' Any runtime error, including one from the late-bound calls on Object variables below, is
        ' skipped and execution moves on. Lists that are only partly filled can therefore still be
        ' stored and the form still closed.
        On Error Resume Next
        Dim objParent As TreeNode
        Dim strGrouplist() As String
        Dim blnReportType As Boolean
        Dim objDomains As Object
        Dim objDomUserName As Object
        Dim objDomPass As Object
        Dim objServers As Object
        Dim iCount As Short
        Dim objPassword As Object
        Dim iServerCount As Short
        Dim objUsername As Object
        Dim objAdserverlist As Object
        Dim strname As String
        Dim objDomUserPassWord As String
        Dim objServerUserPassWord As String
        Dim strtempname2 As String
        Dim strTempName1 As String
        Dim objDomainMachineMapping As New Dictionary(Of String, String)

        Me.Refresh()
        Cursor.Current = Cursors.WaitCursor

        ' Window updates stay locked for the whole collection pass. They are released with
        ' LockWindowUpdate(0) just before each Me.Close call further down.
        mGlob.LockWindowUpdate(CInt(Me.Handle.ToInt32))

        'for not targeted enuemration goes in this loop
        If (optDomServers2.Checked = True) Then
            _serverCount = 0
            _domainCount = 0
            ' Here the helpers receive the arrays and both counters and fill them. No tree walk
            ' happens in this branch.
            If (_isProcessing = False) Then 'If not checked reports targeted to enumerate data domain - not require domain names
                GetProfCompForNotDomReports(objServers, objDomains, _serverCount, _domainCount, objUsername, objPassword)
            Else 'If enumerate the data domain - require domain names and servernames
                GetDomServerForEnumeration(objServers, objDomains, objAdserverlist, _serverCount, _domainCount, objDomUserName, objDomPass, objUsername, objPassword)
            End If

            'For targeted enumeration goes in this loop
        ElseIf (optDomServers1.Checked = True) Then
            ' Both counters restart at zero on every call, so running the method again never
            ' appends to a previous selection.
            _domainCount = 0
            _serverCount = 0
            ' Sizing every array to upper bound 0 gives each one a single empty slot. The lists
            ' stored at the end are then arrays rather than Nothing, even when nothing is
            ' selected.
            ReDim Preserve objServers(_serverCount)
            ReDim Preserve objDomains(_domainCount)
            ReDim Preserve objDomUserName(_domainCount)
            ReDim Preserve objDomPass(_domainCount)
            ReDim Preserve objUsername(_serverCount)
            ReDim Preserve objPassword(_serverCount)


            ' The walk covers only top-level domain nodes, moving through siblings with NextNode.
            ' Machines are reached through each domain's child nodes. If the tree has no root, the
            ' failed index leaves objParent as Nothing and the loop does not run.
            objParent = tvwDomServers.Nodes(0)

            iCount = 0
            iServerCount = 0
            Dim objTempNode As TreeNode

            Do Until objParent Is Nothing

                objTempNode = objParent.FirstNode

                ' A checked domain is handled here only when its icon is not the "domainerror"
                ' image. Under Report1 and Report4 a checked domain adds nothing, and its children
                ' are not scanned either.
                If (objParent.Checked = True) AndAlso (objParent.ImageKey <> "domainerror") Then
                    Select Case _reportSelection.ReportKey
                        Case "Report1", "Report4"

                        Case Else
                            If (NTFSSecurityManagementSuiteCommon.ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.NTFS_DOMAIN_ENUMERATION) Then
                                _domainCount = _domainCount + 1
                                ReDim Preserve objDomains(_domainCount)
                                ReDim Preserve objDomUserName(_domainCount)
                                ReDim Preserve objDomPass(_domainCount)
                                strtempname2 = String.Empty
                                strTempName1 = String.Empty
                                objDomains(_domainCount - 1) = objParent.Text
                                ' iServerCount is only incremented here and is not read again in
                                ' this method.
                                iServerCount = iServerCount + 1

                                'Getting username & password of Domains .
                                NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetUserNamePasswordForDomain(objParent.Text, strtempname2, strTempName1)
                                objDomUserName(_domainCount - 1) = strtempname2
                                objDomPass(_domainCount - 1) = strTempName1

                                Do Until objTempNode Is Nothing
                                    If ((objTempNode.Checked = True) And (objTempNode.ImageKey <> "computererror")) Then
                                        ' Checked, non-error machine nodes go into
                                        ' objDomainMachineMapping rather than straight into
                                        ' objServers. The mapping is turned into server entries
                                        ' once, after the tree walk.
                                        GetSelectedServersInTreeView(objTempNode, objDomainMachineMapping)
                                    End If
                                    objTempNode = objTempNode.NextNode
                                Loop
                            ElseIf (NTFSSecurityManagementSuiteCommon.ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration) Then

                                Dim objDataDomainMachines As New Dictionary(Of String, String)
                                ' The machines are read back from
                                ' ADConnectionManager.DomainMachines after this call, not from the
                                ' dictionary passed in, so the local dictionary is replaced.
                                NTFSSecurityManagementSuiteCommon.ADConnectionManager.ShowStatusForAllDomains(objParent.Text, objDataDomainMachines)
                                objDataDomainMachines = NTFSSecurityManagementSuiteCommon.ADConnectionManager.DomainMachines

                                Select Case _reportSelection.ReportKey
                                    ' Under these report keys a checked domain in AD mode adds no
                                    ' servers. Its child nodes are not scanned either.
                                    Case "Report2", "Report3", "Report5", "Report6", "Report7"

                                    Case Else
                                        For Each objkeyValue As String In objDataDomainMachines.Keys
                                            _serverCount = _serverCount + 1
                                            ReDim Preserve objServers(_serverCount)
                                            ReDim Preserve objUsername(_serverCount)
                                            ReDim Preserve objPassword(_serverCount)
                                            objServerUserPassWord = String.Empty
                                            objDomUserPassWord = String.Empty
                                            strname = String.Empty
                                            ' AD-sourced machines get a leading "\\", so a machine
                                            ' key SRV1 becomes "\\SRV1". Entries taken from the
                                            ' tree mapping below are stored as their keys with no
                                            ' prefix.
                                            objServers(_serverCount - 1) = "\\" & objkeyValue
                                            objDataDomainMachines.TryGetValue(objkeyValue, objDomUserPassWord)

                                            ' The value stored for a machine in DomainMachines is
                                            ' passed in the domain position of the credential
                                            ' lookup. Its results fill that server's user name and
                                            ' password slots.
                                            NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetUserNamePasswordForDomain(objDomUserPassWord, objServerUserPassWord, strname)

                                            objUsername(_serverCount - 1) = objServerUserPassWord
                                            objPassword(_serverCount - 1) = strname
                                        Next

                                        Do Until objTempNode Is Nothing
                                            If ((objTempNode.Checked = True) And (objTempNode.ImageKey <> "computererror")) Then
                                                GetSelectedServersInTreeView(objTempNode, objDomainMachineMapping)
                                            End If
                                            objTempNode = objTempNode.NextNode
                                        Loop
                                End Select

                            End If
                    End Select

                ElseIf (NTFSSecurityManagementSuiteCommon.ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.NTFS_DOMAIN_ENUMERATION) OrElse (NTFSSecurityManagementSuiteCommon.ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration) Then
                    Do Until objTempNode Is Nothing
                        If ((objTempNode.Checked = True) And (objTempNode.ImageKey <> "computererror")) Then
                            GetSelectedServersInTreeView(objTempNode, objDomainMachineMapping)
                        End If
                        objTempNode = objTempNode.NextNode
                    Loop
                Else
                    Do Until objTempNode Is Nothing
                        If ((objTempNode.Checked = True) And (objTempNode.ImageKey <> "computererror")) Then
                            GetSelectedServersInTreeView(objTempNode, objDomainMachineMapping)
                        End If
                        objTempNode = objTempNode.NextNode
                    Loop
                End If
                objParent = objParent.NextNode
            Loop

            ' Dictionary keys are unique, so a machine reached from more than one place becomes a
            ' single server entry. Each entry's value is passed in the domain position of the
            ' credential lookup.
            If objDomainMachineMapping.Count > 0 Then
                For Each objkeyValue As String In objDomainMachineMapping.Keys
                    _serverCount = _serverCount + 1
                    ReDim Preserve objServers(_serverCount)
                    ReDim Preserve objUsername(_serverCount)
                    ReDim Preserve objPassword(_serverCount)
                    strname = String.Empty
                    strtempname2 = String.Empty
                    strTempName1 = String.Empty
                    objServers(_serverCount - 1) = objkeyValue
                    objDomainMachineMapping.TryGetValue(objkeyValue, strTempName1)

                    NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetUserNamePasswordForDomain(strTempName1, strname, strtempname2)
                    objUsername(_serverCount - 1) = strname
                    objPassword(_serverCount - 1) = strtempname2
                Next
            End If

            ' In AD mode, the list passed to ADTableZap depends on the report key. The full-domain
            ' path below uses the same split.
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration Then
                Select Case _reportSelection.ReportKey
                    Case "Report2", "Report3", "Report5", "Report6", "Report7"
                        ADTableZap(objAdserverlist)
                    Case Else
                        ADTableZap(objServers)
                End Select
            End If


        Else

            'for disabling others when No enumeration option is selected
            _serverCount = 0
            ' This path ignores check state and processes every top-level domain node. Both
            ' counters restart at zero first.
            _domainCount = 0
            objParent = tvwDomServers.Nodes(0)
            Do Until objParent Is Nothing
                ' When _isProcessing is False, domain mode records each domain with its
                ' credentials. AD mode instead records every machine from DomainMachines as
                ' "\\name", with credentials.
                If (_isProcessing = False) Then 'If disabled reports targeted to enumerate data domain - Domain na
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.NTFS_DOMAIN_ENUMERATION Then
                        _domainCount = _domainCount + 1
                        ReDim Preserve objDomains(_domainCount)
                        objDomains(_domainCount - 1) = objParent.Text
                        ReDim Preserve objDomUserName(_domainCount)
                        ReDim Preserve objDomPass(_domainCount)
                        strname = String.Empty
                        strtempname2 = String.Empty
                        NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetUserNamePasswordForDomain(objParent.Text, strname, strtempname2)
                        objDomUserName(_domainCount - 1) = strname
                        objDomPass(_domainCount - 1) = strtempname2
                    ElseIf (NTFSSecurityManagementSuiteCommon.ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration) Then
                        Dim objDataDomainMachines As New Dictionary(Of String, String)
                        NTFSSecurityManagementSuiteCommon.ADConnectionManager.ShowStatusForAllDomains(objParent.Text, objDataDomainMachines)

                        objDataDomainMachines = NTFSSecurityManagementSuiteCommon.ADConnectionManager.DomainMachines
                        For Each key As String In objDataDomainMachines.Keys
                            _serverCount = _serverCount + 1
                            ReDim Preserve objServers(_serverCount)
                            ReDim Preserve objUsername(_serverCount)
                            ReDim Preserve objPassword(_serverCount)
                            strname = String.Empty
                            objServerUserPassWord = String.Empty
                            objDomUserPassWord = String.Empty
                            objServers(_serverCount - 1) = "\\" & key
                            objDataDomainMachines.TryGetValue(key, objDomUserPassWord)
                            NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetUserNamePasswordForDomain(objDomUserPassWord, strname, objServerUserPassWord)
                            objUsername(_serverCount - 1) = strname
                            objPassword(_serverCount - 1) = objServerUserPassWord
                        Next

                    End If
                Else
                    If (NTFSSecurityManagementSuiteCommon.ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.NTFS_DOMAIN_ENUMERATION) Then
                        _domainCount = _domainCount + 1
                        ReDim Preserve objDomains(_domainCount)
                        objDomains(_domainCount - 1) = objParent.Text
                        ReDim Preserve objDomUserName(_domainCount)
                        ReDim Preserve objDomPass(_domainCount)
                        strname = String.Empty
                        strtempname2 = String.Empty
                        NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetUserNamePasswordForDomain(objParent.Text, strname, strtempname2)
                        objDomUserName(_domainCount - 1) = strname
                        objDomPass(_domainCount - 1) = strtempname2
                    ElseIf (NTFSSecurityManagementSuiteCommon.ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration) Then
                        ' When _isProcessing is True in AD mode, Report1 and Report4 record only
                        ' domain names, without credentials. Every other report expands the domain
                        ' into machines through GetAllInDomainServersFormat.
                        Select Case _reportSelection.ReportKey
                            Case "Report1", "Report4"
                                _domainCount = _domainCount + 1
                                ReDim Preserve objDomains(_domainCount)
                                objDomains(_domainCount - 1) = objParent.Text

                            Case Else
                                Call GetAllInDomainServersFormat(objParent.Text, objServers, objDomains, objAdserverlist, _serverCount, _domainCount, objDomUserName, objDomPass, objUsername, objPassword)
                        End Select
                    End If
                End If


                objParent = objParent.NextNode
            Loop


            'For group option, username, password , computername in user list
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.NTFS_DOMAIN_ENUMERATION Then
                ' The count checks stop ADTableZap from receiving an array that was never resized,
                ' which is still Nothing on this path.
                If (_domainCount > 0) Then ADTableZap(objDomains)
                If (_serverCount > 0) Then ADTableZap(objServers)
            ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration Then
                ' This repeats the ElseIf condition above, so it is always true when reached. The
                ' report key then chooses the domain list, the AD server list or the server list.
                If (NTFSSecurityManagementSuiteCommon.ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration) Then
                    Select Case _reportSelection.ReportKey
                        Case "Report1", "Report4"
                            ADTableZap(objDomains)
                        Case Else
                            Select Case _reportSelection.ReportKey
                                Case "Report2", "Report3", "Report5", "Report6", "Report7"
                                    ADTableZap(objAdserverlist)
                                Case Else
                                    ADTableZap(objServers)
                            End Select
                    End Select
                End If
            End If
        End If


        ' ReportObj is declared as Object, so MergeColumn2, IsCriteriaRequiredToCollect and the
        ' property assignments are resolved at run time.
        Dim ReportObj As Object = New NTFSAuditorManager.Reports()

        ' The report object shares this form's data handler. The tab name set next is stored on
        ' that same shared handler.
        ReportObj.GObj_DataHandler = GObj_DataHandler

        GObj_DataHandler.GStr_Tab = "Reports-" & _reportSelection.ReportKey

        blnReportType = ReportObj.IsCriteriaRequiredToCollect(_reportSelection.ReportKey)

        ' The first branch runs only when strGrouplist is an array whose entry at iCount is
        ' non-empty, and it sets GroupsRequired to True. Otherwise the same lists are stored with
        ' GroupsRequired set to False.
        If Not (strGrouplist Is Nothing) AndAlso strGrouplist(iCount) <> "" Then
            ' The counters are stored as strings. The stored arrays still include the trailing
            ' empty slot, so a consumer should use these counts rather than the array lengths.
            _reportSelection.DomainCounter = CStr(_domainCount)
            _reportSelection.ServerCounter = CStr(_serverCount)
            _reportSelection.GroupsRequired = True
            _reportSelection.DomainList = objDomains
            _reportSelection.ServerList = objServers
            _reportSelection.GroupsList = strGrouplist
            _reportSelection.IsDialogCancelled = False
            _reportSelection.DomainUserNameList = objDomUserName
            _reportSelection.DomainPasswordList = objDomPass
            _reportSelection.ServerUserNameList = objUsername
            _reportSelection.ServerPasswordList = objPassword

            ' The window update lock is released before Close so the form and its owner can
            ' repaint.
            mGlob.LockWindowUpdate(0)
            Me.Close()
        Else
            _reportSelection.DomainCounter = CStr(_domainCount)
            _reportSelection.ServerCounter = CStr(_serverCount)
            _reportSelection.DomainUserNameList = objDomUserName
            _reportSelection.DomainPasswordList = objDomPass
            _reportSelection.ServerUserNameList = objUsername
            _reportSelection.ServerPasswordList = objPassword
            _reportSelection.GroupsRequired = False
            _reportSelection.DomainList = objDomains
            _reportSelection.ServerList = objServers
            _reportSelection.GroupsList = strGrouplist
            _reportSelection.IsDialogCancelled = False

            mGlob.LockWindowUpdate(0)
            Me.Close()
        End If

        ' Close does not end this method, so the lines below still run after the form is closed.
        ' They copy MergeColumn2 into gblnSortColumn2, restore the cursor and drop the local
        ' references.
        gblnSortColumn2 = ReportObj.MergeColumn2
        ReportObj = Nothing
        Cursor.Current = Cursors.Default
        objServers = Nothing
        objDomains = Nothing
    End Sub

    ''' <summary>
    ''' Expands one domain, strParentname, into its machines and appends them to the caller's arrays
    ''' through ByRef parameters, advancing iServerCounter once per machine. The report key decides
    ''' the format. For Report2, Report3, Report5, Report6 and Report7, domain DOM with machine SRV1
    ''' yields "DOM\SRV1" in varServer and "\\SRV1" in varAdServerList, with no credentials. For
    ''' other reports it yields "\\SRV1" with a user name and password.
    ''' </summary>
    Public Sub GetAllInDomainServersFormat(ByRef strParentname As String, ByRef varServer As Object, ByRef varDomain As Object, ByRef varAdServerList As Object, ByRef iServerCounter As Short, ByRef iDomainCounter As Short, ByRef varDomUserName As Object, ByRef varDomPass As Object, ByRef varServerUserName As Object, ByRef VarServerPassword As Object)
        Dim objDataDomainMachines As New Dictionary(Of String, String)

        Try
            NTFSSecurityManagementSuiteCommon.ADConnectionManager.ShowStatusForAllDomains(strParentname, objDataDomainMachines)
            ' The machine list is read from ADConnectionManager.DomainMachines after
            ' ShowStatusForAllDomains runs for this domain. The local dictionary passed to that
            ' call is discarded.
            objDataDomainMachines = NTFSSecurityManagementSuiteCommon.ADConnectionManager.DomainMachines
            Select Case _reportSelection.ReportKey
                Case "Report2", "Report3", "Report5", "Report6", "Report7"
                    For Each objLdapServer As String In objDataDomainMachines.Keys
                        iServerCounter = iServerCounter + 1
                        ' varServer and varAdServerList grow against the same counter, so a
                        ' machine's two forms share an index.
                        ReDim Preserve varServer(iServerCounter)
                        ReDim Preserve varAdServerList(iServerCounter)
                        varAdServerList(iServerCounter - 1) = "\\" & objLdapServer
                        varServer(iServerCounter - 1) = strParentname & "\" & objLdapServer
                    Next
                Case Else
                    For Each objLdapServer As String In objDataDomainMachines.Keys
                        iServerCounter = iServerCounter + 1
                        ReDim Preserve varServer(iServerCounter)
                        varServer(iServerCounter - 1) = "\\" & objLdapServer
                        ReDim Preserve varServerUserName(iServerCounter)
                        ReDim Preserve VarServerPassword(iServerCounter)
                        Dim strServerUserPassWord As String = String.Empty
                        Dim strDomUserPassWord As String = String.Empty
                        Dim strRetValue As String = String.Empty

                        objDataDomainMachines.TryGetValue(objLdapServer, strDomUserPassWord)

                        ' The machine's dictionary value goes in the domain position of the
                        ' lookup. The user name and password that come back are stored at the
                        ' machine's index.
                        NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetUserNamePasswordForDomain(strDomUserPassWord, strServerUserPassWord, strRetValue)
                        varServerUserName(iServerCounter - 1) = strServerUserPassWord
                        VarServerPassword(iServerCounter - 1) = strRetValue
                    Next
            End Select

        Catch ex As Exception
            ' Entries and counter increments made before the failure remain in the caller's
            ' variables because every parameter is ByRef. The error is logged and not rethrown.
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "GetAllInDomainServersFormat")
        End Try

    End Sub

#End Region


End Class
End Namespace
