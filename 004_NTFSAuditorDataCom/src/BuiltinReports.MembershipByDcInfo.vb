Imports Microsoft.VisualBasic.CallType
Imports System.Data.SqlClient
Imports System.IO

Imports Pelvera.NTFSAuditor.Support
Imports NTFSSecurityManagementSuiteCommon
Imports System.Drawing.Printing


Imports System.Data.OleDb
Imports System.Text.RegularExpressions
Imports System.DirectoryServices

Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet
Imports System.Runtime.CompilerServices

Partial Public Class BuiltinReports
    Inherits Background

    Private fh As String

    Function GetUserMembershipFromDCgroups(ByVal objDCDetails As DomainDCInfo, ByRef GroupPath1 As String, ByVal userpath As String, ByRef dctraversedpath As String) As Boolean

        Dim blnHasRights As Boolean
        Dim strDomain As String = String.Empty
        Dim blnIsMember As Boolean = False
        Dim strGroupPath As String = String.Empty
        Dim strUserPath As String = String.Empty
        Dim lngGroupToken As Integer = 0
        Dim lngUserToken As Integer = 0
        Dim lngGroupTypeFromPath As Integer
        Dim objUserDetails As DirectoryEntry
        Dim rReturn As Object
        Dim traversedpath As List(Of String) = New List(Of String)

        Try
            blnHasRights = objDCDetails.IsHasRights

            If mobjDomainConnectionManager IsNot Nothing OrElse IsInteractive <> "N" Then
                'Do nothing
            ElseIf blnHasRights = False Then
                WriteToLog(5, "Unable to access domain controller with current credentials", "Built-in Reports", "GetUsersMemberShipFromDcgroups")
                Return blnIsMember
            End If


            Call GetUserADsPath(GroupPath1, strGroupPath, objDCDetails.DomainName, objDCDetails.DCName, objDCDetails.UserName, objDCDetails.Password, blnHasRights)
            If Not mblnStopRequested AndAlso Not String.IsNullOrEmpty(strGroupPath) Then
                Call GetUserADsPath(userpath, strUserPath, objDCDetails.DomainName, objDCDetails.DCName, objDCDetails.UserName, objDCDetails.Password, blnHasRights)
                If (Not String.IsNullOrEmpty(strUserPath)) Then
                    GetGroupTokenFrompath(strGroupPath, blnHasRights, objDCDetails.UserName, objDCDetails.Password, lngGroupToken)
                    GetUserTokenFormPath(strUserPath, blnHasRights, objDCDetails.UserName, objDCDetails.Password, lngUserToken)

                    If lngGroupToken = 0 And lngUserToken = 0 Then
                        'Do nothing
                    ElseIf lngGroupToken = lngUserToken Then
                        blnIsMember = True
                        Return blnIsMember
                    End If

                    GetGroupTypeFromPath(strGroupPath, blnHasRights, objDCDetails.UserName, objDCDetails.Password, lngGroupTypeFromPath)
                    If lngGroupTypeFromPath <> 2 Then
                        If blnHasRights Then
                            objUserDetails = New DirectoryEntry(strGroupPath)
                        Else
                            objUserDetails = New DirectoryEntry(strGroupPath, objDCDetails.UserName, objDCDetails.Password)
                        End If

                        rReturn = objUserDetails.Invoke("ismember", New Object() {strUserPath})
                        If rReturn = True Then
                            blnIsMember = True
                            Return blnIsMember
                        Else
                            blnIsMember = FilterOnlyGroupsFromGivenGroup(strGroupPath, strUserPath, dctraversedpath, objDCDetails, traversedpath)
                            If blnIsMember = True Then Return blnIsMember
                        End If
                    End If

                End If

            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetUserMembershipFromDCgroups")
        Finally
        End Try

        Return blnIsMember

    End Function

    Sub GetGroupTokenFrompath(path As String, blnHasRights As Boolean, strUserName As String, strPassword As String, ByRef lngGroupToken As Integer)

        Dim objLDAPEntry As DirectoryEntry
        Dim lngTokenvalue As Integer
        Try
            If blnHasRights Then
                objLDAPEntry = New DirectoryEntry(path)
            Else
                objLDAPEntry = New DirectoryEntry(path, strUserName, strPassword)
            End If
            lngGroupToken = 0
            If Not objLDAPEntry Is Nothing Then
                objLDAPEntry.RefreshCache(New String() {"primarygrouptoken"})
                lngTokenvalue = 0
                For Each lngTokenvalue In objLDAPEntry.Properties("primarygrouptoken")
                    lngGroupToken = lngTokenvalue
                Next
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetGroupTokenFromPath")
        Finally
        End Try
    End Sub

    Sub GetUserTokenFormPath(userpath As String, blnHasRights As Boolean, strUserName As String, strPassword As String, ByRef lngGroupToken As Integer)

        Dim objLDAPEntry As DirectoryEntry
        Dim lngTokenvalue As Integer
        Try

            lngGroupToken = 0
            If userpath = "" Then
                Exit Sub
            End If

            If blnHasRights Then
                objLDAPEntry = New DirectoryEntry(userpath)
            Else
                objLDAPEntry = New DirectoryEntry(userpath, strUserName, strPassword)
            End If

            If Not objLDAPEntry Is Nothing Then
                objLDAPEntry.RefreshCache(New String() {"primarygroupid"})
                For Each lngTokenvalue In objLDAPEntry.Properties("primarygroupid")
                    lngGroupToken = lngTokenvalue
                Next
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetUserTokenFromPath")
        Finally
        End Try
    End Sub

    Sub GetGroupTypeFromPath(path As String, blnHasRights As Boolean, strUserName As String, strPassword As String, ByRef lngGroupToken As Integer)

        Dim objLDAPEntry As DirectoryEntry
        Dim lngTokenvalue As Integer
        Try
            If blnHasRights Then
                objLDAPEntry = New DirectoryEntry(path)
            Else
                objLDAPEntry = New DirectoryEntry(path, strUserName, strPassword)
            End If
            lngGroupToken = 0
            If Not objLDAPEntry Is Nothing Then
                objLDAPEntry.RefreshCache(New String() {"grouptype"})
                lngTokenvalue = 0
                For Each lngTokenvalue In objLDAPEntry.Properties("grouptype")
                    lngGroupToken = lngTokenvalue
                Next
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetGroupTypeFromPath")
        Finally
        End Try
    End Sub


    Private Function FilterOnlyGroupsFromGivenGroup(ByVal strGroupPath As String, strUserpath As String, ByRef Paths As String, ByVal objDCDetails As DomainDCInfo, ByRef TraversedPath As List(Of String)) As Boolean

        Dim blnIsMember As Boolean = False
        Dim blnResult As Boolean = False
        Dim blnHasRights As Boolean
        Dim objDirEntry As DirectoryEntry
        Dim objDirSearcher As DirectorySearcher
        Dim srSearchResults As SearchResult
        Dim strSearchResults As String = String.Empty
        Dim strParenthGroupPath As String = String.Empty
        Dim lngGroupTypeFromPath As Integer
        Dim strUserName As String = String.Empty
        Dim strUserPassword As String = String.Empty
        Dim strDomainName As String = String.Empty

        Try
            blnHasRights = objDCDetails.IsHasRights

            strUserName = objDCDetails.UserName
            strUserPassword = objDCDetails.Password
            strDomainName = objDCDetails.DCName

            If Not TraversedPath.Contains(strGroupPath) Then
                TraversedPath.Add(strGroupPath)
            Else
                WriteToLog(0, "Looping detected in path:" & Space(1) & Paths & Space(1) & "while traversing group membership for" & Space(1) & strUserpath, "Built-in Reports", "FilterOnlyGroupsFromGivenGroup")
                Return blnIsMember
            End If
            If Not mblnStopRequested Then
                If blnHasRights Then
                    objDirEntry = New DirectoryEntry(strGroupPath)
                Else
                    objDirEntry = New DirectoryEntry(strGroupPath, strUserName, strUserPassword)
                End If

                objDirSearcher = New DirectorySearcher(objDirEntry, "(&(objectClass=group))")
                objDirSearcher.CacheResults = False
                objDirSearcher.PageSize = 999
                objDirSearcher.SizeLimit = 0
                objDirSearcher.AttributeScopeQuery = "member"

                Using colSearchResults As SearchResultCollection = objDirSearcher.FindAll
                For Each srSearchResults In colSearchResults
                    strSearchResults = ""
                    Dim strPrevPaths As String = Paths
                    Call GetGroupTypeFromPath(srSearchResults.Path, blnHasRights, strUserName, strUserPassword, lngGroupTypeFromPath)
                    If (lngGroupTypeFromPath <> 2) Then
                        blnResult = IsMemberOfResultGroup(srSearchResults.Path, strUserpath, objDCDetails, strSearchResults)
                        If Not strSearchResults = "" Then
                            Paths = Paths & "->" & strSearchResults
                        End If
                        If blnResult = True Then
                            Exit For
                        Else
                            blnResult = FilterOnlyGroupsFromGivenGroup(srSearchResults.Path, strUserpath, Paths, objDCDetails, TraversedPath)
                            If blnResult = True Then
                                Exit For
                            End If
                            Paths = strPrevPaths
                        End If
                    End If
                Next
                End Using
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "FilterOnlyGroupsFromGivenGroup")
        Finally
            If objDirSearcher IsNot Nothing Then objDirSearcher.Dispose()
            If objDirEntry IsNot Nothing Then objDirEntry.Dispose()
        End Try

        Return blnResult
    End Function

    Private Function IsMemberOfResultGroup(ByRef strGroupPath As String, strUserpath As String, objDCDetails As DomainDCInfo, ByRef strSearchResultPath As String) As Boolean

        Dim blnIsMember As Boolean = False
        Dim blnHasRights As Boolean
        Dim objParentGroup As DirectoryEntry
        Dim objSearchResultGroup As DirectoryEntry
        Dim strDomainName As String = String.Empty
        Dim strUserName As String = String.Empty
        Dim strUserpass As String = String.Empty
        Dim lngGroupToken As Integer = 0
        Dim reply As String = String.Empty
        Dim strParentGrouptoken As Integer = 0
        Dim strGroupname As String = String.Empty
        Dim rReturn As Object

        Try
            blnHasRights = objDCDetails.IsHasRights
            strDomainName = objDCDetails.DCName

            strUserName = objDCDetails.UserName
            strUserpass = objDCDetails.Password

            strGroupname = strGroupPath
            Call GetGroupTokenFrompath(strGroupname, blnHasRights, strUserName, strUserpass, lngGroupToken)
            Call GetUserTokenFormPath(strUserpath, blnHasRights, strUserName, strUserpass, strParentGrouptoken)

            If lngGroupToken = 0 And strParentGrouptoken = 0 Then
                'Do nothing
            ElseIf lngGroupToken = strParentGrouptoken Then
                blnIsMember = True
                If blnHasRights Then
                    objSearchResultGroup = New DirectoryEntry(strGroupname)
                Else
                    objSearchResultGroup = New DirectoryEntry(strGroupname, strUserName, strUserpass)
                End If
                strSearchResultPath = objSearchResultGroup.Name
                Return blnIsMember
            End If
            If Not ContainsText(strGroupname, strDomainName) Then
                strGroupname = strDomainName & "/" & strGroupname
            End If
            If Not ContainsText(strGroupname, "LDAP://") Then
                strGroupname = "LDAP://" & strGroupname
            End If

            If blnHasRights Then
                objSearchResultGroup = New DirectoryEntry(strGroupname)
            Else
                objSearchResultGroup = New DirectoryEntry(strGroupname, strUserName, strUserpass)
            End If
            strSearchResultPath = objSearchResultGroup.Name

            If blnHasRights Then
                objParentGroup = New DirectoryEntry(strGroupname)
            Else
                objParentGroup = New DirectoryEntry(strGroupname, strUserName, strUserpass)
            End If

            ' Incase the searchresult list has group member from other domain.
            rReturn = objParentGroup.Invoke("ismember", New Object() {strUserpath})
            If rReturn = True Then
                blnIsMember = True
                Return blnIsMember
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "BindToDomainControllerPath")
        Finally
            strGroupname = Nothing
            rReturn = Nothing
        End Try
        Return blnIsMember

    End Function

    Public Function IsMemberOfAdminstrator(userpath As String, objDCDetails As DomainDCInfo) As Boolean

        Dim objUserDetails As DirectoryEntry
        Dim blnHasRights As Boolean
        Dim strAdministrators As String = String.Empty
        Dim lngAdmintoken As Integer = 0
        Dim lngUserToken As Integer = 0
        Dim strUserpath As String = String.Empty
        Dim strserverName As String = String.Empty
        Dim lngGroupTypeFromPath As Integer
        Dim rReturn As Object
        Dim strUserName As String = String.Empty
        Dim strPassword As String = String.Empty
        Dim strDomain As String = String.Empty
        Dim strDomainController As String = String.Empty
        Dim blnIsMember As Boolean = False

        Try

            strserverName = objDCDetails.ServerName
            strDomainController = objDCDetails.DCName

            blnHasRights = objDCDetails.IsHasRights
            strUserName = objDCDetails.UserName
            strPassword = objDCDetails.Password
            strDomain = objDCDetails.DomainName

            If (strserverName <> strDomainController) Then
                Exit Function
            Else

                GetUserADsPath("BUILTIN/ADMINISTRATORS", strAdministrators, strDomain, strDomainController, strUserName, strPassword, blnHasRights)
                If strAdministrators = "" Then
                    Exit Function
                End If


                GetUserADsPath(userpath, strUserpath, strDomain, strDomainController, strUserName, strPassword, blnHasRights)
                If strUserpath = "" Then
                    Exit Function
                End If


                GetGroupTokenFrompath(strAdministrators, blnHasRights, strUserName, strPassword, lngAdmintoken)
                GetUserTokenFormPath(strUserpath, blnHasRights, strUserName, strPassword, lngUserToken)
                If lngAdmintoken = 0 And lngUserToken = 0 Then
                ElseIf lngAdmintoken = lngUserToken Then
                    blnIsMember = True
                    Return blnIsMember
                End If

                GetGroupTypeFromPath(strAdministrators, blnHasRights, strUserName, strPassword, lngGroupTypeFromPath)
                If lngGroupTypeFromPath <> 2 Then

                    If blnHasRights Then
                        objUserDetails = New DirectoryEntry(strAdministrators)
                    Else
                        objUserDetails = New DirectoryEntry(strAdministrators, strUserName, strPassword)
                    End If

                    rReturn = objUserDetails.Invoke("ismember", New Object() {strUserpath})
                    If rReturn = True Then
                        blnIsMember = True
                        Return blnIsMember
                    End If
                End If

            End If


        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsMemberofAdministratorsGroup")
        Finally
            rReturn = Nothing
            objUserDetails = Nothing
            strUserpath = Nothing
            strAdministrators = Nothing
        End Try
        Return blnIsMember
    End Function

    Private Function CheckFolderPathExists(strFolderPath As String, ByRef blnExists As Boolean) As Object
        Dim oConn As Object = Nothing, rs As Object = Nothing
        Dim db As String

        Try
            db = DatabaseName.Substring(DatabaseName.LastIndexOf("\") + 1)

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                oConn = CreateObject("ADODB.Connection")
                rs = CreateObject("ADODB.Recordset")

                If OpenConnection(oConn, Me.CurrentPath(db)) Then
                    If OpenRecordSet(rs, "Select * from [tblFolders-SOXPermissions] where [Folder Path] =" & Quotes(strFolderPath), oConn) Then
                        If Not rs Is Nothing Then
                            If rs.State Then
                                If rs.EOF Then
                                    blnExists = False
                                Else
                                    blnExists = True
                                End If
                            End If
                        End If
                    End If
                    CloseRecordset(rs)
                End If

                CloseConnection(oConn)

            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                db = ADConnectionManager.GetSQLDBName()
                If OpenDBConnectionEx(oConn, db) Then
                    If OpenRecordsetEx(oConn, rs, "Select * from [" & _
                       ADConnectionManager.GetSQLTablesName() & fh & TimeStampName & "tblFolders-SOXPermissions] where [Folder Path] =" & Quotes(strFolderPath)) Then
                        If Not rs Is Nothing Then
                            If rs.State Then
                                If rs.EOF Then
                                    blnExists = False
                                Else
                                    blnExists = True
                                End If
                            End If
                        End If
                    End If
                    CloseRecordsetEx(rs)
                End If
                CloseDBConnectionEx(oConn)
            End If

        Catch ex As System.Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "CheckFolderPathExists")
        End Try
        Return blnExists

    End Function

    Partial Friend Class ShareCache

        Private Shared nameLookup As New Dictionary(Of String, String)
        Private Shared pathLookup As New Dictionary(Of String, String)
        Private Shared groupLookup As New Dictionary(Of String, String)
        Private Shared memberLookup As New Dictionary(Of String, String)
        Private Shared processedItems As New List(Of String)
        Private Shared accountLookup As New Dictionary(Of String, String)
        Private Shared skippedItems As New List(Of String)


        Private itemList As List(Of String)
        Private currentItem As String
        Public shares As List(Of String)
        Public Sub New()
            itemList = New List(Of String)
            shares = New List(Of String)
            If pathLookup.Count = 0 Then
                InitializeLookups()
            End If
        End Sub
    End Class

End Class
