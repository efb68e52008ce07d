' Partial-class members of the wizard form that turn the selected scan profile, or the domains
' found for a parent name, into parallel ByRef arrays of targets and per-domain credentials, and
' pass them on to the report-configuration table. Domain and computer lists come from
' ReportHelpers, keyed on the text of ProfileComboBox's selected item. Credentials come from
' ADConnectionManager, looked up per domain name. The Get methods grow the caller's arrays one
' slot at a time using counters the caller also passes in, and two of them finish through
' ADTableZap, which clears unnamed rows and then saves the report selection. The remaining members
' refill tvwDomServers with domains or walk it for checked nodes, and most of them log errors
' through mGlob.WriteToLog without rethrowing.
#Region "Imports"
Imports System.Resources.ResourceReader
Imports System.Data.SqlClient
Imports System.ComponentModel
Imports System.Resources
Imports System.Collections.Generic
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Spreadsheet
Imports DocumentFormat.OpenXml.Packaging
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports
#End Region

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmBRWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Collects every computer of every domain in the selected profile into varServer as a UNC
    ''' name, with that domain's user name and password in the matching slot of the two credential
    ''' arrays; varDomain and iDomainCounter are accepted but not touched here.
    ''' </summary>
    Public Sub GetProfCompForNotDomReports(ByRef varServer As Object, ByRef varDomain As Object, ByRef iServerCounter As Short, ByRef iDomainCounter As Short, ByRef varServerUserName As Object, ByRef varServerPassword As Object)
        Dim lstDomains As New List(Of String)
        Try
            Dim pclvarDomainsList, varDomainsList As Object
            pclvarDomainsList = New Object
            varDomainsList = New Object
            ' The helper fills pclvarDomainsList with the domain names, and only that list is read
            ' below; the second output is ignored in this method.
            If ReportHelpers.GetDomainListForScanProfile(ProfileComboBox.SelectedItem.ToString(), pclvarDomainsList, varDomainsList) Then
                If Not pclvarDomainsList Is Nothing Then
                    Dim strTmp As Object
                    For Each strTmp In pclvarDomainsList
                        Dim varComputerList As Object
                        Dim varServersList As Object
                        varComputerList = New Object
                        varServersList = New Object
                        ReportHelpers.GetComputerListForScanProfile(ProfileComboBox.SelectedItem.ToString(), strTmp, varComputerList, varServersList)
                        ' Each computer name returned for the current domain strTmp adds one
                        ' server entry, so a domain with three computers adds three slots.
                        For Each strTmp12 As Object In varComputerList
                            iServerCounter = iServerCounter + 1
                            ' ReDim Preserve sets the upper bound to the new counter, so each
                            ' array is one element longer than the number of filled entries.
                            ' Starting from 0, the first computer makes the counter 1 and the
                            ' bounds 0..1, and index 0 is written.
                            ReDim Preserve varServer(iServerCounter)
                            ReDim Preserve varServerUserName(iServerCounter)
                            ReDim Preserve varServerPassword(iServerCounter)
                            Dim strServerUserName As String = String.Empty
                            Dim strServerPassword As String = String.Empty
                            varServer(iServerCounter - 1) = "\\" & strTmp12
                            ' Credentials are taken per domain rather than per computer, so every
                            ' server of one domain gets the same user name and password.
                            ADConnectionManager.GetUserNamePasswordForDomain(CStr(strTmp), strServerUserName, strServerPassword)
                            varServerUserName(iServerCounter - 1) = strServerUserName
                            varServerPassword(iServerCounter - 1) = strServerPassword
                        Next
                    Next
                End If
            End If
            ' Runs even when the profile lookup returns False or yields no domains, so the table
            ' is still cleared and the selection saved with whatever varServer holds.
            ADTableZap(varServer)
        Catch ex As Exception
            ' Inside a Catch block VB fills the Err object from the exception, so Err.Number and
            ' Err.Description describe the failure that stopped the loop; arrays already grown
            ' stay as they are.
            Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizard", "GetProfCompForNotDomReports")
        End Try
    End Sub

    ''' <summary>
    ''' Removes report-config rows whose TaskName is null from whichever backend is active, then
    ''' saves the current report selection together with the supplied target array.
    ''' </summary>
    Public Sub ADTableZap(ByRef varContentHolder As Object)
        Dim ReportNo As Short
        Try
            ' Only the MSAccess and SQLServer backends are handled; any other value skips the
            ' delete but still saves the selection.
            If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                ReportHelpers.DeleteTableRows("tblReportConfig", StartupModule.GObj_DataHandler.DbName("Reports"), "[TaskName] is null")
            ElseIf (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer) Then
                ' The SQL table name is built from a tables-name prefix, a per-database resource
                ' name and tblReportConfig, all wrapped in a single pair of brackets.
                ReportHelpers.ZapSQLTable("[" + ADConnectionManager.GetSQLTablesName() + StartupModule.GObj_DataHandler.GetTableResName("Reports") + "tblReportConfig]", StartupModule.GObj_DataHandler.SingleSQLDbName("Reports"), "[TaskName] is null")
            End If
            ' The report number is the key with the word Report removed, so "Report104" becomes
            ' 104; a key that leaves non-numeric text makes CShort fail and the error is logged.
            ReportNo = CShort(Replace(_reportSelection.ReportKey, "Report", ""))
            ' The flag passed is whether the number is below 300: 104 gives True, 300 gives False.
            SaveReportSelections(_reportSelection.ReportKey, ReportNo < 300, varContentHolder)
        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizard", "ADTableZap")
        End Try
    End Sub
    ''' <summary>
    ''' Fills domain or server arrays according to ADConnectionManager.EnumerationMode and the
    ''' selected report; for any mode other than the two tested below it changes nothing.
    ''' </summary>
    Public Sub GetDomServerForEnumeration(ByRef varServer As Object, ByRef varDomain As Object, ByRef varAdServerList As Object, ByRef iServerCounter As Short, ByRef iDomainCounter As Short, ByRef varDomUserName As Object, ByRef varDomPass As Object, ByRef varServerUserName As Object, ByRef VarServerPassword As Object)
        Try
            If ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration Then
                Dim varDomainList, varDomainsList As Object
                varDomainList = New Object
                varDomainsList = New Object
                ReportHelpers.GetDomainListForScanProfile(ProfileComboBox.SelectedItem.ToString(), varDomainList, varDomainsList)
                ' In this call the second output of GetDomainListForScanProfile is used as a
                ' count, so a count of 2 makes domainIndex run 0 to 1 over varDomainList.
                For domainIndex As Integer = 0 To CInt(varDomainsList - 1)
                    iDomainCounter = iDomainCounter + 1
                    ReDim Preserve varDomain(iDomainCounter)
                    ReDim Preserve varDomUserName(iDomainCounter)
                    ReDim Preserve varDomPass(iDomainCounter)
                    Dim strDomUsername As String = String.Empty
                    Dim strDomPassword As String = String.Empty
                    ' Same growth pattern as the server arrays: the counter is raised first and
                    ' the entry written one below it, leaving a trailing empty slot.
                    varDomain(iDomainCounter - 1) = varDomainList(domainIndex)
                    ADConnectionManager.GetUserNamePasswordForDomain(CStr(varDomainList(domainIndex)), strDomUsername, strDomPassword)
                    varDomUserName(iDomainCounter - 1) = strDomUsername
                    varDomPass(iDomainCounter - 1) = strDomPassword
                Next
                ' Return after saving so that the NTFS branch below is never reached in AD mode.
                ADTableZap(varDomain)
                Return

            ElseIf ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.NTFS_DOMAIN_ENUMERATION Then
                ' Report1 and Report4 take only domain names, with no credentials and no server
                ' list.
                If _reportSelection.ReportKey = "Report1" Or _reportSelection.ReportKey = "Report4" Then
                    Dim varDomainsListSinElem, varDomainSinList As Object
                    varDomainsListSinElem = New Object
                    varDomainSinList = New Object
                    ReportHelpers.GetDomainListForScanProfile(ProfileComboBox.SelectedItem.ToString(), varDomainsListSinElem, varDomainSinList)
                    For domainIndex As Integer = 0 To CInt(varDomainSinList - 1)
                        iDomainCounter = iDomainCounter + 1
                        ReDim Preserve varDomain(iDomainCounter)
                        varDomain(iDomainCounter - 1) = varDomainsListSinElem(domainIndex)
                    Next
                    ADTableZap(varDomain)
                Else
                    Dim varFirDomChoice, varSecDomChoice As Object
                    varFirDomChoice = New Object
                    varSecDomChoice = New Object
                    Dim arrSelComp As New List(Of String)
                    ' The profile's chosen computers form varAdServerList, which is what this
                    ' branch finally passes to ADTableZap.
                    ReportHelpers.GetComputerListView(ProfileComboBox.SelectedItem.ToString(), arrSelComp)
                    Dim lngCounterSer As Long = arrSelComp.Count
                    ' For an empty selection the bound is -1, which gives a zero-length array
                    ' rather than an error.
                    ReDim varAdServerList(lngCounterSer - 1)
                    ReDim Preserve varDomain(iDomainCounter)
                    For computerIndex As Integer = 0 To arrSelComp.Count - 1
                        varAdServerList(computerIndex) = "\\" + arrSelComp(computerIndex).ToString()
                    Next
                    ' ReDim without Preserve discards the contents kept by the line above, so
                    ' varDomain leaves this branch as a fresh array of iDomainCounter + 1 empty
                    ' elements.
                    ReDim varDomain(iDomainCounter)
                    Dim varDomainsListSecondCase, varDomainSecondList As Object
                    varDomainsListSecondCase = New Object
                    varDomainSecondList = New Object
                    ReportHelpers.GetDomainListForScanProfile(ProfileComboBox.SelectedItem.ToString(), varDomainsListSecondCase, varDomainSecondList)
                    ' For each profile domain, its servers are fetched, and the count output
                    ' serverArrForDom sets how many entries of serverList are read.
                    For domainIndex As Integer = 0 To CInt(varDomainSecondList - 1)
                        Dim serverList, serverArrForDom As Object
                        serverList = New Object
                        serverArrForDom = New Object
                        ReportHelpers.GetComputerListForScanProfile(ProfileComboBox.SelectedItem.ToString(), varDomainsListSecondCase(domainIndex), serverList, serverArrForDom)
                        For serverIndex As Integer = 0 To CInt(serverArrForDom - 1)
                            iServerCounter = iServerCounter + 1
                            ReDim Preserve varServer(iServerCounter)
                            ReDim Preserve varServerUserName(iServerCounter)
                            ReDim Preserve VarServerPassword(iServerCounter)
                            ' Names here are stored exactly as the helper returns them, without
                            ' the \\ prefix added in the other paths.
                            varServer(iServerCounter - 1) = serverList(serverIndex).ToString()
                            Dim strServerUserName As String = String.Empty
                            Dim strServerPassword As String = String.Empty
                            ADConnectionManager.GetUserNamePasswordForDomain(CStr(varDomainsListSecondCase(domainIndex)), strServerUserName, strServerPassword)
                            varServerUserName(iServerCounter - 1) = strServerUserName
                            VarServerPassword(iServerCounter - 1) = strServerPassword
                        Next
                    Next
                    ' The saved selection uses the UNC list from arrSelComp, not the per-domain
                    ' varServer list built just above.
                    ADTableZap(varAdServerList)
                End If

            End If

        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizard", "GetDomServerForEnumeration")
        End Try
    End Sub
    ''' <summary>
    ''' Builds server targets from the machines ADConnectionManager reports for strParentname; it
    ''' does not call ADTableZap, so saving is left to the caller.
    ''' </summary>
    Public Sub GetAllInDomainServersFormat(ByRef strParentname As String, ByRef varServer As Object, ByRef varDomain As Object, ByRef varAdServerList As Object, ByRef iServerCounter As Short, ByRef iDomainCounter As Short, ByRef varDomUserName As Object, ByRef varDomPass As Object, ByRef varServerUserName As Object, ByRef VarServerPassword As Object)
        Try
            Dim DomainMachines As New Dictionary(Of String, String)
            ' The dictionary passed in is replaced by ADConnectionManager.DomainMachines on the
            ' next line, so the result is read from that property after this call.
            ADConnectionManager.ShowStatusForAllDomains(strParentname, DomainMachines)
            DomainMachines = ADConnectionManager.DomainMachines
            ' Reports 2, 3, 5, 6 and 7 go to the Else branch; every other key gets UNC names plus
            ' credentials.
            If Not (_reportSelection.ReportKey = "Report2" Or _reportSelection.ReportKey = "Report3" Or _reportSelection.ReportKey = "Report5" Or _reportSelection.ReportKey = "Report6" Or _reportSelection.ReportKey = "Report7") Then
                For Each entry As String In DomainMachines.Keys
                    iServerCounter = iServerCounter + 1
                    ReDim Preserve varServer(iServerCounter)
                    varServer(iServerCounter - 1) = "\\" + entry
                    ReDim Preserve varServerUserName(iServerCounter)
                    ReDim Preserve VarServerPassword(iServerCounter)
                    Dim strServerDetails As String = String.Empty
                    Dim strServerUserName As String = String.Empty

                    Dim strServerPassword As String = String.Empty
                    ' The value stored for a machine is used as the domain name for the credential
                    ' lookup; a missing key leaves it empty.
                    DomainMachines.TryGetValue(entry, strServerDetails)
                    ADConnectionManager.GetUserNamePasswordForDomain(strServerDetails, strServerUserName, strServerPassword)
                    varServerUserName(iServerCounter - 1) = strServerUserName
                    VarServerPassword(iServerCounter - 1) = strServerPassword
                Next
            Else
                ' For the listed reports no credentials are collected and varAdServerList grows in
                ' step with varServer, sharing iServerCounter.
                For Each entry As String In DomainMachines.Keys
                    iServerCounter = iServerCounter + 1
                    ReDim Preserve varServer(iServerCounter)
                    ReDim Preserve varAdServerList(iServerCounter)
                    varAdServerList(iServerCounter - 1) = "\\" + entry
                    ' Here varServer holds parent\machine, while varAdServerList holds the UNC
                    ' form of the same machine.
                    varServer(iServerCounter - 1) = strParentname + "\" + entry
                Next
            End If
        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizard", "GetAllInDomainServersFormat")
        End Try
    End Sub

    ''' <summary>
    ''' Asks a late-bound COM object for the domain controller of strDomain; GetDCName fills
    ''' strComputerName by reference, and an empty string is returned if it sets nothing.
    ''' </summary>
    Private Function GetDomainControllerName(ByRef strDomain As String) As String
        Dim strComputerName As String = String.Empty
        ' CreateObject resolves the ProgID at run time, so a missing registration raises here, and
        ' this function has no handler of its own.
        Dim rtcResultsHandle As Object = CreateObject("NTFSSecAuditorRPT.ARKStandardReports")
        With rtcResultsHandle
            .WndHandle = 0
            .ErrorLogFileName = mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True)
            .DBFileName = mGlob.CurrentPath("Reports", True)
            .IsMDB = True
            ' WndHandle, the log and database paths and IsMDB are set first because the object
            ' reads them when GetDCName runs.
            .GetDCName(strDomain, Nothing, strComputerName)
        End With
        rtcResultsHandle = Nothing
        Return strComputerName
    End Function

    Private Sub AddForestMenuItemClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' The tree is refilled only when forest enumeration reports success.
            If ADConnectionManager.EnumerateDomainsInForest Then
                ReportHelpers.FillTreeWithDomainsEX(tvwDomServers, True, True, "computers", False)
            End If
        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizard", "AddForestToolStripMenuItem")
        End Try
    End Sub
    
    Private Sub EmptyClickHandler(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub
    
    ''' <summary>
    ''' Asks for binding options with blank defaults, then repopulates tvwDomServers with nodes in
    ''' the unchecked state.
    ''' </summary>
    Private Sub AddDomainButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim strDomain As String = ""
            Dim blnInverse As Boolean = False
            ADConnectionManager.GetBindingOptions(strDomain, blnInverse, Nothing, True)
            ReportHelpers.FillTreeWithDomainsEX(tvwDomServers, CBool(False), CBool(False), "unchecked", False)
        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizard", "cmdAddDomain_Click")
        End Try
    End Sub

    Private Sub EmptyToolStripItemClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs)
    End Sub
   
    ''' <summary>
    ''' Same steps as AddDomainButtonClick, so the menu and the button leave the tree in the same
    ''' state.
    ''' </summary>
    Private Sub AddDomainMenuItemClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim strDomain As String = ""
            Dim blnInverse As Boolean = False
            ADConnectionManager.GetBindingOptions(strDomain, blnInverse, Nothing, True)
            ReportHelpers.FillTreeWithDomainsEX(tvwDomServers, CBool(False), CBool(False), "unchecked", False)
        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizard", "cmdAddDomain_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Walks domain nodes and their child nodes in objTreeview, reading each node's checked state,
    ''' and remembers the text of the last checked parent and child; it returns False on the normal
    ''' path, and the error path logs and falls out returning the default False.
    ''' </summary>
    Public Function EnumerateAndValidateHostSelection(ByRef objTreeview As TreeView, ByRef blnHasRootNode As Boolean) As Boolean
        On Error GoTo ErrTrap
        Dim booSuccess1, blnChecked As Boolean
        booSuccess1 = True : blnChecked = False
        Dim dimLocalDomain As New Dictionary(Of String, String)
        Dim objNode, objSubNode As TreeNode
        Dim strParentNode, strChildNode As String
        strParentNode = String.Empty : strChildNode = String.Empty
        If objTreeview IsNot Nothing Then
            If objTreeview.Nodes.Count > 0 Then
                ' With a root node the walk starts at the first child of the second top-level
                ' node, so the tree must have at least two top-level nodes or Nodes(1) raises and
                ' control goes to ErrTrap.
                If blnHasRootNode Then
                    objNode = objTreeview.Nodes(1).FirstNode
                Else
                    objNode = objTreeview.Nodes(0)
                End If
                If objNode IsNot Nothing Then
                    Do Until objNode Is Nothing
                        objSubNode = objNode.FirstNode
                        ' A domain whose first child has the torch image key has its child nodes
                        ' skipped; the domain node's own check is still read below.
                        If objSubNode.ImageKey <> "torch" Then
                            Do Until objSubNode Is Nothing
                                blnChecked = False
                                If (objTreeview.CheckBoxes) Then
                                    blnChecked = objSubNode.Checked
                                Else
                                    ' Without checkboxes, a node counts as checked only when its
                                    ' ImageKey is exactly "checked".
                                    blnChecked = IIf(objSubNode.ImageKey = "checked", True, False)
                                End If
                                If (blnChecked) Then
                                    If (objSubNode.Parent IsNot Nothing) Then
                                        strParentNode = objSubNode.Parent.Text
                                        strChildNode = objSubNode.Text
                                    End If
                                End If
                                objSubNode = objSubNode.NextNode
                            Loop
                        End If
                        blnChecked = False
                        If (objTreeview.CheckBoxes) Then
                            blnChecked = objNode.Checked
                        Else
                            blnChecked = IIf(objNode.ImageKey = "checked", True, False)
                        End If
                        ' A checked domain node overwrites strParentNode, even one set from a
                        ' checked child in the same pass.
                        If (blnChecked) Then
                            strParentNode = objNode.Text
                        End If
                        objNode = objNode.NextNode
                    Loop

                    If Not booSuccess1 Then
                        Return True
                    End If
                End If
            End If
        End If


        Return False
' On Error GoTo sends any runtime error here; after logging, the function ends and returns False.
ErrTrap:
        Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizard", "EnumerateAndValidateHostSelection")
    End Function


End Class
End Namespace
