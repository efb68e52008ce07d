Imports System.Collections.ObjectModel
Imports System.Management.Automation
Imports System.Management.Automation.Runspaces

Namespace NTFSAuditorDynamicAccesscontrol
    ''' <summary>
    ''' The DAC reports' reads of central access policies and rules from Active Directory and of the
    ''' policy applied to a folder (GetAppliedCAPonFolders, handed on to the manager's own GetDAC read), through
    ''' the ActiveDirectory module and Get-Acl in PowerShell.
    ''' </summary>
    Public Class BuildinReportsDAC

        ' The manager's part (020) references this one, so its GetDAC is reached by name.
        Public Sub GetAppliedCAPonFolders(ByVal FolderPath As String, ByRef AppliedCAP As String)
            CreateObject("NTFSManagerDataCom.DynamicAccessControl.GetDAC").GetAppliedCAPonFolders(FolderPath, AppliedCAP)
        End Sub

        ''' <summary>
        ''' Each central access policy known to the domain controller (or the domain of the folder)
        ''' strTarget as "policy name#member rules" (the rules' names joined by ", ").
        ''' </summary>
        Public Function GetallavailableCAP(ByVal strTarget As String) As List(Of String)
            Return RunScript("Get-ADCentralAccessPolicy -Filter * -Server $target | ForEach-Object { $_.Name + '#' + (($_.Members | ForEach-Object { (Get-ADCentralAccessRule -Identity $_ -Server $target).Name }) -join ', ') }", strTarget, "GetallavailableCAP")
        End Function

        ''' <summary>
        ''' Each central access rule of strTarget as "resource condition#rule name#permissions", the
        ''' permissions being the rule's current access control list in SDDL form.
        ''' </summary>
        Public Function GetallAvailableCARwithpermissions(ByVal strTarget As String) As List(Of String)
            Return RunScript("Get-ADCentralAccessRule -Filter * -Server $target | ForEach-Object { $_.ResourceCondition + '#' + $_.Name + '#' + $_.CurrentAcl }", strTarget, "GetallAvailableCARwithpermissions")
        End Function

        ''' <summary>
        ''' The access the account (SID string) is given on the folder by its access rules, one entry
        ''' per rule ("Allow: rights" or "Deny: rights"); empty when no rule names the account or
        ''' the folder's security can't be read.
        ''' </summary>
        Public Function GetShareSpecificAccountDACPermissions(ByVal strFolderPath As String, ByVal strAccountSid As String, ByVal strPolicy As String) As List(Of String)
            Dim lstPermissions As New List(Of String)
            Try
                Dim objSecurity As System.Security.AccessControl.DirectorySecurity = System.IO.Directory.GetAccessControl(strFolderPath)
                For Each objRule As System.Security.AccessControl.FileSystemAccessRule In objSecurity.GetAccessRules(True, True, GetType(System.Security.Principal.SecurityIdentifier))
                    If String.Equals(objRule.IdentityReference.Value, strAccountSid, StringComparison.OrdinalIgnoreCase) Then
                        lstPermissions.Add(objRule.AccessControlType.ToString() & ": " & objRule.FileSystemRights.ToString())
                    End If
                Next
            Catch ex As Exception
                NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, ex.Message, "DataCom-Dynamic Access Control", "GetShareSpecificAccountDACPermissions")
            End Try
            Return lstPermissions
        End Function

        Private Function RunScript(ByVal strScript As String, ByVal strTarget As String, ByVal strFunctionName As String) As List(Of String)
            Dim lstLines As New List(Of String)
            Dim rs As Runspace = Nothing
            Try
                rs = RunspaceFactory.CreateRunspace()
                rs.Open()
                rs.SessionStateProxy.SetVariable("target", strTarget)
                Dim objPipeline As Pipeline = rs.CreatePipeline()
                objPipeline.Commands.AddScript("Import-Module ActiveDirectory; " & strScript)
                Dim output As Collection(Of PSObject) = objPipeline.Invoke()
                rs.Close()
                For Each item As PSObject In output
                    If item IsNot Nothing Then lstLines.Add(item.ToString())
                Next
            Catch ex As Exception
                NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, ex.Message, "DataCom-Dynamic Access Control", strFunctionName)
            Finally
                If rs IsNot Nothing Then
                    rs.Dispose()
                End If
            End Try
            Return lstLines
        End Function
    End Class
End Namespace
