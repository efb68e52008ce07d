Imports System.DirectoryServices

Namespace Global.ARKRpt70

    ''' <summary>
    ''' The account reports' component (ProgID ARKRpt70.UsersGroups), created by 015
    ''' Reports.CollectBuiltinReports for the users and groups reports (8-13, 15). It reads the
    ''' accounts of each domain (blnDomain) or server ("\\SRV") through the Windows (WinNT)
    ''' directory provider, as ARKInfo does, and the logon rights through WMI, into DBFileName's
    ''' tblUser under ReportID (a server's rows with a blank domain, as the reports select them); a
    ''' domain or server that cannot be read gets a row whose UserName (groups: GroupName) is
    ''' "Error: ...", which the reports show, and the error is logged.
    ''' </summary>
    Public Class UsersGroups

        Public Property WndHandle As Integer
        Public Property ErrorLogFileName As String
        Public Property DBFileName As String
        Public Property ReportID As String

        Private Const UF_ACCOUNTDISABLE As Integer = &H2
        Private Const UF_LOCKOUT As Integer = &H10
        Private Const UF_PASSWD_CANT_CHANGE As Integer = &H40
        Private Const UF_DONT_EXPIRE_PASSWD As Integer = &H10000

        ''' <summary>The user accounts, built-in or custom, with their disabled and locked-out state.</summary>
        Public Sub GetServerUsers(ByVal varSources As Object, ByVal blnDomain As Boolean)
            ForEachAccount(varSources, blnDomain, "User", "GetServerUsers",
                Sub(strDomain, strServer, objUser)
                    Dim lngFlags As Integer = objUser.Properties("UserFlags").Value
                    AddUser(strDomain, strServer, Nothing, objUser.Name, UserType(objUser), IIf(lngFlags And UF_ACCOUNTDISABLE, "Disabled", "Active"), IIf(lngFlags And UF_LOCKOUT, "Locked Out", "Not Locked Out"), Nothing, Nothing)
                End Sub)
        End Sub

        ''' <summary>The local and global groups.</summary>
        Public Sub GetServerGroups(ByVal varSources As Object, ByVal blnDomain As Boolean)
            ForEachAccount(varSources, blnDomain, "Group", "GetServerGroups",
                Sub(strDomain, strServer, objGroup)
                    AddUser(strDomain, strServer, objGroup.Name, Nothing, IIf(objGroup.Properties("groupType").Value = 2, "Global Group", "Local Group"), Nothing, Nothing, Nothing, Nothing)
                End Sub)
        End Sub

        ''' <summary>Each user's password settings (never expires, must change at next logon, cannot change).</summary>
        Public Sub GetPasswordSettings(ByVal varSources As Object, ByVal blnDomain As Boolean)
            ForEachAccount(varSources, blnDomain, "User", "GetPasswordSettings",
                Sub(strDomain, strServer, objUser)
                    Dim lngFlags As Integer = objUser.Properties("UserFlags").Value
                    If lngFlags And UF_DONT_EXPIRE_PASSWD Then AddUser(strDomain, strServer, Nothing, objUser.Name, UserType(objUser), Nothing, Nothing, "Password never expires", Nothing)
                    If objUser.Properties("PasswordExpired").Value = 1 Then AddUser(strDomain, strServer, Nothing, objUser.Name, UserType(objUser), Nothing, Nothing, "User must change password at next logon", Nothing)
                    If lngFlags And UF_PASSWD_CANT_CHANGE Then AddUser(strDomain, strServer, Nothing, objUser.Name, UserType(objUser), Nothing, Nothing, "User cannot change password", Nothing)
                End Sub)
        End Sub

        ''' <summary>The accounts holding the logon rights (the computer's applied policy, WMI RSOP_UserPrivilegeRight).</summary>
        Public Sub GetSplLogonUsers(ByVal varSources As Object, ByVal blnDomain As Boolean)
            Dim dicRights As New Dictionary(Of String, String) From {{"SeInteractiveLogonRight", "Log on locally"}, {"SeServiceLogonRight", "Log on as a service"}, {"SeBatchLogonRight", "Log on as a batch job"}}
            For Each varSource As Object In varSources
                Dim strName As String = Replace(varSource, "\\", "")
                If Trim(strName) = "" Then Continue For
                Dim strDomain As String = IIf(blnDomain, strName, " "), strServer As String = IIf(blnDomain, " ", strName)
                Try
                    For Each objRight As System.Management.ManagementObject In New System.Management.ManagementObjectSearcher(New System.Management.ManagementScope("\\" & strName & "\root\rsop\computer"), New System.Management.ObjectQuery("Select UserRight, AccountList From RSOP_UserPrivilegeRight Where Precedence = 1")).Get()
                        If Not dicRights.ContainsKey(objRight("UserRight")) Then Continue For
                        For Each strAccount As String In objRight("AccountList")
                            Using objAccount As New DirectoryEntry("WinNT://" & Replace(strAccount, "\", "/"))
                                AddUser(strDomain, strServer, Nothing, strAccount, objAccount.SchemaClassName, Nothing, Nothing, Nothing, dicRights(objRight("UserRight")))
                            End Using
                        Next
                    Next
                Catch ex As Exception
                    AddError(strDomain, strServer, ex, "GetSplLogonUsers", Nothing)
                End Try
            Next
        End Sub

        Private Sub ForEachAccount(ByVal varSources As Object, ByVal blnDomain As Boolean, ByVal strClass As String, ByVal strProcedure As String, ByVal objWrite As Action(Of String, String, DirectoryEntry))
            For Each varSource As Object In varSources
                Dim strName As String = Replace(varSource, "\\", "")
                If Trim(strName) = "" Then Continue For
                Dim strDomain As String = IIf(blnDomain, strName, " "), strServer As String = IIf(blnDomain, " ", strName)
                Try
                    Using objContainer As New DirectoryEntry("WinNT://" & strName & IIf(blnDomain, "", ",computer"))
                        objContainer.Children.SchemaFilter.Add(strClass)
                        For Each objAccount As DirectoryEntry In objContainer.Children
                            objWrite(strDomain, strServer, objAccount)
                        Next
                    End Using
                Catch ex As Exception
                    AddError(strDomain, strServer, ex, strProcedure, IIf(strClass = "Group", New String() {"Local Group Info.", "Global Group Info."}, Nothing))
                End Try
            Next
        End Sub

        ''' <summary>A built-in account has a relative ID below 1000 (Administrator 500, Guest 501).</summary>
        Private Shared Function UserType(ByVal objUser As DirectoryEntry) As String
            Dim objSid As New System.Security.Principal.SecurityIdentifier(CType(objUser.Properties("objectSid").Value, Byte()), 0)
            Return IIf(CLng(objSid.Value.Substring(objSid.Value.LastIndexOf("-"c) + 1)) < 1000, "Built-in User", "Custom User")
        End Function

        Private Sub AddUser(ByVal strDomain As String, ByVal strServer As String, ByVal strGroup As String, ByVal strUser As String, ByVal strType As String, ByVal strStatus As String, ByVal strAccountStatus As String, ByVal strPwdStatus As String, ByVal strPrivilege As String)
            NTFSSecAuditorRPT.ARKStandardReports.AddRow(DBFileName, ErrorLogFileName, "ARKRpt70.UsersGroups-" & ReportID, "tblUser", New String() {"DomainName", "ServerName", "GroupName", "UserName", "Type", "Status", "AccountStatus", "PwdStatus", "Privilege", "ReportID"}, New Object() {strDomain, strServer, strGroup, strUser, strType, strStatus, strAccountStatus, strPwdStatus, strPrivilege, ReportID})
        End Sub

        ''' <summary>The error row of a domain or server (groups: one per group type the report lists), and the log line.</summary>
        Private Sub AddError(ByVal strDomain As String, ByVal strServer As String, ByVal ex As Exception, ByVal strProcedure As String, ByVal arrGroupTypes As String())
            Dim strError As String = "Error: " & ex.Message
            If arrGroupTypes Is Nothing Then
                AddUser(strDomain, strServer, Nothing, strError, Nothing, Nothing, Nothing, Nothing, Nothing)
            Else
                For Each strType As String In arrGroupTypes
                    AddUser(strDomain, strServer, strError, strError, strType, Nothing, Nothing, Nothing, Nothing)
                Next
            End If
            NTFSSecAuditorRPT.ARKStandardReports.LogError(ErrorLogFileName, "ARKRpt70.UsersGroups-" & strProcedure, Trim(strDomain & " " & strServer) & ": " & ex.Message)
        End Sub

    End Class

End Namespace
