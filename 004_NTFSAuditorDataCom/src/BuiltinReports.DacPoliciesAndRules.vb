' Builds dynamic access control reports by resolving a domain controller for each domain or share
' folder, obtaining credentials for it, and then enumerating central access policies and rules and
' writing them to two tables. Each public method stores the table names in fields, resolves the
' domain controller through a late-bound COM object, and runs the credential and connection steps.
' It then passes the rule lines to GetPermissionBuffermtd, which hands each rule to
' ParseCARPermissions to write one permission row per entry. Policy lines go to
' SampleMethodForAll. The helpers read the table-name fields, so a public method must run first to
' set them.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Security
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.ComponentModel
Imports System.Windows.Forms

''' <summary>
''' Generates information about groups or the users in a domain or about file permissions on servers.
''' </summary>
''' <remarks></remarks>
Partial Public Class BuiltinReports
    ''' <summary>
    ''' Domain controller credentials. They are cleared for each domain, or when the server changes,
    ''' and refilled from the stored domain credentials or the connection manager's object; they
    ''' persist between iterations and calls.
    ''' </summary>
    Private strPDCEMULUsername As String
    Private strPDCEMULPassword As String
    ''' <summary>
    ''' Checked before each folder in GetCAPandRulespermissions; when True the loop exits and no
    ''' further folders are processed. Nothing in this file sets it.
    ''' </summary>
    Private blnInterruptProcess As Boolean
    ''' <summary>
    ''' Holds the share folder currently being processed by GetCAPandRulespermissions.
    ''' </summary>
    Private strFolderPath As String
    ''' <summary>
    ''' Queried for each domain's connection status and stored connection object, and passed to
    ''' ConnectToComputer.
    ''' </summary>
    Dim xObjConMGR As NTFSSecurityManagementSuiteCommon.ConnectionManager
    ''' <summary>
    ''' strDBTablename receives policy rows and strDBTablename2 receives rule-permission rows;
    ''' ParseCARPermissions reads strDBTablename2 from here rather than from a parameter.
    ''' </summary>
    Dim strDBTablename As String
    Dim strDBTablename2 As String
    ''' <summary>
    ''' blnLogonCanceled holds the HasRights("") result in non-interactive mode; blnCanceled holds
    ''' ConnectToComputer's return value, or True when the connection step is skipped.
    ''' </summary>
    Private blnLogonCanceled As Boolean
    Private blnCanceled As Boolean
    ''' <summary>
    ''' Late-bound, so DACParse is resolved at run time and its result is treated as a list of
    ''' strings.
    ''' </summary>
    Private objDACParser As Object = New SddlParser

#Region "DAC Policies and Rules"


    ''' <summary>
    ''' Generates dynamic access control policies and rules
    ''' </summary>
    ''' <param name="strReportID">The report ID.</param>
    ''' <param name="WndHandle">Handle to the main window. This is used to display error message boxes.</param>
    ''' <param name="strTablename1">The name of the database file,which stores the DAC policie details</param>
    ''' <param name="strTablename2">The name of the database file,which stores the DAC rule details</param>
    ''' <param name="varDomains">Array of domain names.</param>
    ''' <param name="varServers">Array of computer names as specified by the domain names in the varDomains parameter.</param>
    ''' <param name="varDomainUserName">Reserved for future use. </param>
    ''' <param name="varDomainPassword">Reserved for future use. </param>
    ''' <param name="varServerUserName">Reserved for future use.</param>
    ''' <param name="varServerPassword">Reserved for future use.</param>
    ''' <remarks></remarks>

    Public Sub GetDACpoliciesandRules(ByRef strReportID As String, ByRef WndHandle As Integer, ByVal strTablename1 As String, ByVal strTablename2 As String, Optional ByRef varDomains As Object = Nothing, Optional ByRef varServers As Object = Nothing, Optional ByRef varDomainUserName As Object = Nothing, Optional ByRef varDomainPassword As Object = Nothing, Optional ByRef varServerUserName As Object = Nothing, Optional ByRef varServerPassword As Object = Nothing)

        Dim blnDomainctrlCanceled As Boolean
        Dim objConnectionStatus As mVariables.ConMGRConnectionStatusEnum
        Dim intCount As Short
        Dim objxrObj As Object
        Dim arrSubdomains() As String
        ' One enumerator instance is reused for every domain in this call.
        Dim ccCAPSRules As New NTFSAuditorDynamicAccesscontrol.BuildinReportsDAC

        Dim objConnectAsInfo As Object = Nothing
        Dim blnServerctrlCanceled As Boolean = False
        Dim objConnection As Object = Nothing
        Dim objConnectObject As Object = Nothing

        ' Policy lines are "#"-separated with the two values used at positions 0 and 1; rule lines
        ' carry taggee type, rule name and permission buffer.
        Dim colAvailableCapsBuffer As New List(Of String)
        Dim colAvailableCartBuffer As New List(Of String)

        Dim strTaggeeName() As String
        Dim conStatus As Object
        Dim conObject As Object
        Dim strDomainUsername As String
        Dim strDomainPassword As String
        Dim blnLocalDomain As Boolean

        ' Stored in fields because ParseCARPermissions takes no table parameter.
        strDBTablename = strTablename1
        strDBTablename2 = strTablename2

        DatabaseName = "NTFSSABR.ark"

        ShowDetailedProgressTrack("", "", "Finding domain controller. Please wait", False, False)

        Try
            ' varServers and varDomains are parallel: index i pairs server i with domain i, so
            ' varDomains needs at least as many elements as varServers. A Nothing or non-array
            ' varServers produces no report rows.
            If ((Not IsNothing(varServers)) And IsArray(varServers)) Then
                For intCount = 0 To UBound(varServers)
                    ' Entries with no domain or a blank server name are skipped.
                    If Not (varDomains(intCount) = Nothing) Then
                        If (Trim(varServers(intCount)) <> "") Then
                            strDomainUsername = String.Empty
                            strDomainPassword = String.Empty
                            AssignedServerName = varServers(intCount)

                            If (Not String.IsNullOrEmpty(varDomains(intCount))) Then
                                ' Per-entry handler: a failure for one domain is logged and the
                                ' loop moves to the next entry.
                                Try

                                    ' A fresh COM object is created per entry only to resolve the
                                    ' domain controller, and released right after.
                                    objxrObj = CreateObject("NTFSSecAuditorRPT.ARKStandardReports")

                                    objxrObj.WndHandle = 0
                                    objxrObj.ErrorLogFileName = CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log")
                                    objxrObj.DBFileName = CurrentPath("Reports")

                                    arrSubdomains = varDomains(intCount).Split("\")
                                    AssignedDomainName = varDomains(intCount)
                                    strPDCEMULUsername = String.Empty
                                    strPDCEMULPassword = String.Empty

                                    objxrObj.GetDCName(AssignedDomainName, AssignedServerName, AssignedDomainController)
                                    objxrObj = Nothing

                                    ' Strips the UNC prefix, e.g. "\\DC01" becomes "DC01".
                                    AssignedDomainController = AssignedDomainController.Replace("\\", "").Trim


                                    ' Only interactive mode looks up credentials and connects;
                                    ' otherwise just the rights check is recorded.
                                    If (IsInteractive = "Y") Then
                                        If Not String.IsNullOrEmpty(AssignedDomainName) Then
                                            NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetUserNamePasswordForDomain(AssignedDomainName, strPDCEMULUsername, strPDCEMULPassword)
                                            blnLocalDomain = NTFSSecurityManagementSuiteCommon.ADConnectionManager.IsLocalBinding
                                        End If

                                        ' The connection step runs if either stored credential is
                                        ' non-empty or HasRights("") is False; with both empty and
                                        ' rights present it is skipped and blnCanceled is set to
                                        ' True.
                                        If Not (String.IsNullOrEmpty(strPDCEMULUsername) And String.IsNullOrEmpty(strPDCEMULPassword) And HasRights("")) Then
                                            conStatus = xObjConMGR.GetConnectionStatus(AssignedDomainName)
                                            conObject = Nothing

                                            ' Credentials from the connection manager's stored
                                            ' object replace those from the domain credential
                                            ' store.
                                            If (xObjConMGR.GetConnectionObject(AssignedDomainName, conObject) = True) Then
                                                strPDCEMULUsername = conObject.GetInfo((mVariables.ConMGRPropertyEnum.ConMGRPropertyUserName))
                                                strPDCEMULPassword = conObject.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyPassword)
                                                conObject = Nothing
                                            End If

                                            ' No connection is attempted when the recorded status
                                            ' equals the login-canceled value.
                                            If (Not (conStatus = mVariables.ConMGRPropertyEnum.ConMGRPropertyLoginCanceled)) Then
                                                ' Connects to the domain controller's root\cimv2
                                                ' namespace; the cancel flags and status come back
                                                ' through ByRef arguments.
                                                blnCanceled = ConnectToComputer(xObjConMGR, AssignedDomainName, AssignedDomainController, "root\cimv2", strPDCEMULUsername, strPDCEMULPassword, objConnection, blnServerctrlCanceled, MainWindowHandle, objConnectionStatus, blnDomainctrlCanceled, objConnectObject, blnLocalDomain)

                                                ' After a cancel on the domain controller step,
                                                ' credentials are reloaded from the connection
                                                ' manager's object if one exists.
                                                If (blnDomainctrlCanceled = True) Then

                                                    If (xObjConMGR.GetConnectionObject(AssignedDomainName, objConnectAsInfo) = True) Then
                                                        strPDCEMULUsername = objConnectAsInfo.GetInfo((mVariables.ConMGRPropertyEnum.ConMGRPropertyUserName))
                                                        strPDCEMULPassword = objConnectAsInfo.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyPassword)
                                                        objConnectAsInfo = Nothing
                                                    End If

                                                End If
                                            End If
                                        Else
                                            blnCanceled = True
                                        End If
                                    Else
                                        blnLogonCanceled = HasRights("")
                                    End If

                                    ShowDetailedProgressTrack("", "", "Enumerating the DAC Policy", False, False)
                                    ' Enumeration uses only the domain controller name and runs
                                    ' whatever the outcome of the connection step.
                                    colAvailableCapsBuffer = ccCAPSRules.GetallavailableCAP(AssignedDomainController)
                                    colAvailableCartBuffer = ccCAPSRules.GetallAvailableCARwithpermissions(AssignedDomainController)

                                    ' Rule permissions are written before the policies.
                                    GetPermissionBuffermtd(colAvailableCartBuffer)
                                    For Each strEachline As String In colAvailableCapsBuffer
                                        ' A policy line without "#" raises an index error here,
                                        ' caught by the per-entry handler, which abandons that
                                        ' domain's remaining lines.
                                        strTaggeeName = Split(strEachline, "#")
                                        SampleMethodForAll(strDBTablename, strTaggeeName(0), strTaggeeName(1), AssignedDomainName, True)
                                    Next
                                Catch ex As Exception
                                    WriteToLog(Err.Number, Err.Description, "GetDACPoliciesandRules", "Built-in Reports")
                                End Try
                            End If
                        End If
                    End If
                Next

            End If
        Catch ex As Exception
            ' Catches errors outside the per-entry handler, such as indexing varDomains beyond its
            ' bounds, and ends the whole run.
            WriteToLog(Err.Number, Err.Description, "GetDACPoliciesandRules", "Built-in Reports")
        End Try


    End Sub

#End Region


#Region "CAP and Rules"
    ''' <summary>
    ''' Generates the permissions for CAR, CAP and DAC.
    ''' </summary>
    ''' <param name="varShareFoldersList">List of file folders used  to determine if they are available on the computer given by the varSharecomputerList parameter. The array maybe a single dimensional array or a two dimensional array. If the array is a single dimensional array, then the total number of elements should be same as the elements present in varSharecomputerList parameter. If the array is two dimensional then only the first column elements are considered.</param>
    ''' <param name="varEnumShareFolderslevel">Specifies the level in the folder hierarchy, for which, the permissions have to be enumerated.</param>
    ''' <param name="varSubFolderlevelList">A list of file folder for which the permissions have to be enumerated.</param>
    ''' <param name="strTableName1">>The name of the database file,which stores the permissions information</param>
    ''' <param name="strTableName2">The name of the database file,which stores the permission details information</param>
    ''' <param name="blnHideIdenticalPermissons">If this parameter is set to True,then duplicate records are not inserted into database</param>
    ''' <remarks></remarks>

    Public Sub GetCAPandRulespermissions(ByVal varShareFoldersList() As Object, ByVal varEnumShareFolderslevel() As Object, ByVal varSubFolderlevelList() As Object, ByVal strTableName1 As String, ByVal strTableName2 As String, ByVal blnHideIdenticalPermissons As Boolean, ByVal varShareDomainList() As Object)
        Dim objxrObj As Object
        Dim blnDomainctrlCanceled As Boolean
        Dim blnServerctrlCanceled As Boolean = False
        Dim objConnectionStatus As mVariables.ConMGRConnectionStatusEnum

        ' Receives policy lines in the same "#" format as in GetDACpoliciesandRules.
        Dim colADsPath As New List(Of String)()
        Dim colAvailableCartBuffer As New List(Of String)()
        Dim ccCAPSRules As NTFSAuditorDynamicAccesscontrol.BuildinReportsDAC
        Dim objConnection As Object = Nothing
        Dim objConnectAsInfo As Object = Nothing
        Dim objConnectObject As Object = Nothing
        Dim conObject As Object
        Dim ConStatus2 As Object

        Dim tmpArray() As String

        Dim strDomainName As String = String.Empty
        Dim blnlocaldomain As Boolean

        Dim sampleDomainnameS As String()

        Dim strServerName As String

        Try
            Cursor.Current = Cursors.Arrow
            strDBTablename = strTableName1
            strDBTablename2 = strTableName2


            DatabaseName = "NTFSSABR.ark"

            ' Stops at GetUpperBound(0) - 1, so with three folders (upper bound 2) only indices 0
            ' and 1 are processed. varShareDomainList is indexed in parallel.
            For intCount As Integer = 0 To (varShareFoldersList.GetUpperBound(0) - 1)

                ' The interrupt flag is tested once per folder, before any work for it.
                If Not (blnInterruptProcess) Then
                    strServerName = GetServerNameFromUNCPath(varShareFoldersList(intCount))
                    ' Cached controller, domain and credentials are cleared only when the server
                    ' changes, so consecutive folders on one server reuse them. The compare is
                    ' case-sensitive: "FS1" and "fs1" count as different.
                    If Not (String.Compare(strServerName, AssignedServerName) = 0) Then
                        AssignedDomainController = String.Empty
                        AssignedServerName = String.Empty
                        AssignedDomainName = String.Empty
                        strPDCEMULUsername = String.Empty
                        strPDCEMULPassword = String.Empty
                    End If
                    AssignedServerName = strServerName
                    strFolderPath = varShareFoldersList(intCount)

                    ShowDetailedProgressTrack("", "", "Finding domain controller.Please wait", False, False)

                    ' Without a domain for this folder, the remaining AssignedDomainName and
                    ' controller are used (empty after a server change).
                    If (Not String.IsNullOrEmpty(varShareDomainList(intCount))) Then

                        objxrObj = CreateObject("NTFSSecAuditorRPT.ARKStandardReports")

                        objxrObj.WndHandle = 0
                        objxrObj.ErrorLogFileName = CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log")
                        objxrObj.DBFileName = CurrentPath("Reports")

                        'get only the subdomain 
                        sampleDomainnameS = varShareDomainList(intCount).Split("\")
                        If sampleDomainnameS.Length > 0 AndAlso Not String.IsNullOrEmpty(sampleDomainnameS(0)) Then
                            strDomainName = sampleDomainnameS(0).Remove(0, 1)
                        End If

                        AssignedDomainName = varShareDomainList(intCount)

                        strPDCEMULUsername = String.Empty
                        strPDCEMULPassword = String.Empty
                        objxrObj.GetDCName(varShareDomainList(intCount), strServerName, AssignedDomainController)
                        objxrObj = Nothing

                        AssignedDomainController = AssignedDomainController.Replace("\\", "").Trim

                        ' An unresolved controller is only logged; processing of the folder
                        ' continues.
                        If (AssignedDomainController = String.Empty) Then
                            WriteToLog(0, "Unable to find domain controller.The reported information may be incorrect", "Built-in Reports", "GetCAPandRulespermissions")
                        End If

                    End If

                    ' Status and server cancel flag are reset before each folder so values from
                    ' the previous folder do not carry over.
                    objConnectionStatus = mVariables.ConMGRConnectionStatusEnum.ConMGRConnectionStatusNotConnected
                    blnServerctrlCanceled = True
                    If (IsInteractive = "Y") Then
                        If Not String.IsNullOrEmpty(AssignedDomainName) Then
                            NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetUserNamePasswordForDomain(AssignedDomainName, strPDCEMULUsername, strPDCEMULPassword)
                            blnlocaldomain = NTFSSecurityManagementSuiteCommon.ADConnectionManager.IsLocalBinding
                        End If
                        ' Unlike GetDACpoliciesandRules, this connects only when the caller lacks
                        ' rights and no credentials were found; Not applies to HasRights alone.
                        ' Otherwise blnCanceled becomes True.
                        If Not HasRights("") And String.IsNullOrEmpty(strPDCEMULUsername) And String.IsNullOrEmpty(strPDCEMULPassword) Then
                            ConStatus2 = xObjConMGR.GetConnectionStatus(AssignedDomainName)
                            conObject = Nothing
                            If (xObjConMGR.GetConnectionObject(AssignedDomainName, conObject) = True) Then
                                strPDCEMULUsername = conObject.GetInfo((mVariables.ConMGRPropertyEnum.ConMGRPropertyUserName))
                                strPDCEMULPassword = conObject.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyPassword)
                                conObject = Nothing

                            End If

                            ' No connection is attempted when the recorded status equals the
                            ' login-canceled value.
                            If (Not (ConStatus2 = mVariables.ConMGRPropertyEnum.ConMGRPropertyLoginCanceled)) Then
                                blnCanceled = ConnectToComputer(xObjConMGR, AssignedDomainName, AssignedDomainController, "root\cimv2", strPDCEMULUsername, strPDCEMULPassword, objConnection, blnServerctrlCanceled, MainWindowHandle, objConnectionStatus, blnDomainctrlCanceled, objConnectObject, blnlocaldomain)
                                If (blnDomainctrlCanceled = True) Then

                                    ' After a cancel, credentials are reloaded from the connection
                                    ' manager's stored object.
                                    If (xObjConMGR.GetConnectionObject(AssignedDomainName, objConnectAsInfo) = True) Then
                                        strPDCEMULUsername = objConnectAsInfo.GetInfo((mVariables.ConMGRPropertyEnum.ConMGRPropertyUserName))
                                        strPDCEMULPassword = objConnectAsInfo.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyPassword)
                                        objConnectAsInfo = Nothing
                                    End If

                                End If
                            End If


                        Else
                            blnCanceled = True
                        End If
                    Else
                        blnLogonCanceled = HasRights("")
                    End If

                    ShowDetailedProgressTrack("", "", "Currently processing: " & AssignedDomainName, False, False)
                    ' A new enumerator is created for each folder.
                    ccCAPSRules = New NTFSAuditorDynamicAccesscontrol.BuildinReportsDAC
                    ' Enumeration is keyed by the folder path rather than the domain controller.
                    colADsPath = ccCAPSRules.GetallavailableCAP(varShareFoldersList(intCount))

                    colAvailableCartBuffer = ccCAPSRules.GetallAvailableCARwithpermissions(varShareFoldersList(intCount))

                    GetPermissionBuffermtd(colAvailableCartBuffer)

                    For Each strEachline As String In colADsPath
                        tmpArray = Split(strEachline, "#")
                        ' A line without "#" raises an index error, caught by the single outer
                        ' handler, which stops all remaining folders.
                        SampleMethodForAll(strDBTablename, tmpArray(0), tmpArray(1), AssignedDomainName, True)

                    Next

                Else
                    ' Leaves the loop at the first folder seen after an interrupt is requested.
                    Exit For
                End If
            Next
        Catch ex As Exception
            ' One handler wraps the whole loop, so an exception in any folder ends processing of
            ' all later folders.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetCAPandRulespermissions")
        End Try

    End Sub
    ''' <summary>
    ''' Use to get permission buffer 
    ''' </summary>
    ''' <param name="ACLobject">CAP</param>
    ''' <remarks></remarks>

    Private Sub GetPermissionBuffermtd(ByVal ACLobject As List(Of String))
        ' Each line is "taggee type#rule name#permission buffer"; "T#R#B" calls
        ' ParseCARPermissions("R", "T", "B"). Fields past the third are ignored, and fewer than
        ' three raise an index error that propagates to the caller's handler.
        Dim TempBuffer As String()
        Dim strtaggeetype As String = String.Empty
        Dim strAraname As String = String.Empty
        For Each strEachline As String In ACLobject
            TempBuffer = Split(strEachline, "#")
            strAraname = TempBuffer(1)
            strtaggeetype = TempBuffer(0)
            ParseCARPermissions(strAraname, strtaggeetype, TempBuffer(2))
        Next


    End Sub

    ''' <summary>
    ''' Parses the permission entries of an access rule and stores each of them.
    ''' </summary>
    ''' <param name="strCARName">The access rule name.</param>
    ''' <param name="strTaggeeType">The taggee type.</param>
    ''' <param name="strPermBuffer">The raw permission buffer.</param>
    ''' <remarks></remarks>
    Private Sub ParseCARPermissions(ByVal strCARName As String, ByVal strTaggeeType As String, ByVal strPermBuffer As String)
        ' These three values persist across entries and lines, so a field missing from an entry
        ' keeps the value from the previous entry.
        Dim strAccessType As String
        Dim strTrustee As String
        Dim colPermissions As New List(Of String)()
        Dim strPermissions As String
        strAccessType = String.Empty
        strPermissions = String.Empty
        strTrustee = String.Empty
        Dim arrEntries() As String
        Dim arrFields() As String
        Dim strEntry As String

        ' The parser turns the raw buffer into lines of readable entries.
        colPermissions = objDACParser.DACParse(strPermBuffer)

        For Each strLine As String In colPermissions
            ' Each line holds entries separated by "&&", and each entry holds "#"-separated
            ' fields.
            arrEntries = Split(strLine, "&&")
            For Each strEntry In arrEntries
                arrFields = Split(strEntry, "#")
                If arrFields.Length > 1 Then
                    ' "Allowed" maps to ALLOW_ONLY and "Denied" to DENY_ONLY; a type with neither
                    ' keeps the previous access type.
                    If arrFields(0).Contains("Type:") Then
                        If arrFields(0).Contains("Allowed") Then
                            strAccessType = ALLOW_ONLY
                        ElseIf arrFields(0).Contains("Denied") Then
                            strAccessType = DENY_ONLY
                        End If
                    End If
                    If arrFields(1).Contains("Permissions:") Then
                        ' Substring(12) drops the 12-character label "Permissions:", assuming it
                        ' starts the field: "Permissions: Read" gives "Read".
                        strPermissions = Trim(arrFields(1).Substring(12))
                    End If
                    If arrFields.Length > 2 AndAlso arrFields(2).Contains("Trustee:") Then
                        ' The trustee field is optional; Substring(8) drops "Trustee:", so
                        ' "Trustee: X" gives "X".
                        strTrustee = Trim(arrFields(2).Substring(8))
                    End If
                    ' Writes one row per entry to the rule-permission table.
                    PermMethodForAll(strDBTablename2, strTaggeeType, strCARName, strTrustee, strAccessType, strPermissions)
                Else
                    ' An entry with no "#", such as an empty piece after a trailing "&&", still
                    ' writes a row carrying only the taggee type.
                    PermMethodForAll(strDBTablename2, strTaggeeType, "", "", "", "")
                End If
            Next
        Next

    End Sub
#End Region
End Class
