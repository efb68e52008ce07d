Imports System.Collections.ObjectModel
Imports System.Management.Automation
Imports System.Management.Automation.Runspaces

Namespace DynamicAccessControl
    ''' <summary>
    ''' Reads the central access policy applied to a folder or file, through the same Get-Acl
    ''' -Audit call that PermissionManager uses to set one.
    ''' </summary>
    Public Class GetDAC
        ''' <summary>
        ''' AppliedCAP gets the policy name, or an empty string when none is applied or the
        ''' security descriptor cannot be read.
        ''' </summary>
        Public Sub GetAppliedCAPonFolders(ByVal FolderPath As String, ByRef AppliedCAP As String)
            AppliedCAP = String.Empty
            Dim rs As Runspace = Nothing
            Try
                rs = RunspaceFactory.CreateRunspace()
                rs.Open()
                rs.SessionStateProxy.SetVariable("folderPath", FolderPath)
                Dim pipeLine1 As Pipeline = rs.CreatePipeline()
                pipeLine1.Commands.AddScript("(get-acl $folderPath -audit).CentralAccessPolicyName")
                Dim output As Collection(Of PSObject) = pipeLine1.Invoke()
                rs.Close()
                For Each item As PSObject In output
                    If item IsNot Nothing Then AppliedCAP = item.ToString()
                Next
            Catch ex As Exception
                NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Dynamic Access Control", "GetAppliedCAPonFolders")
            Finally
                If rs IsNot Nothing Then
                    rs.Dispose()
                End If
            End Try
        End Sub

        ''' <summary>Names of the central access policies the domain controller holds.</summary>
        Public Function GetallavailableCAP(ByVal DomainController As String) As List(Of String)
            Return RunDACQuery(DomainController, "", "", "Get-ADCentralAccessPolicy -Filter * -Server $dc | % { $_.Name }")
        End Function

        ''' <summary>The policies that hold rules, each as "name#distinguished name".</summary>
        Public Function GetallapplicableCAP(ByVal DomainController As String) As List(Of String)
            Return RunDACQuery(DomainController, "", "", "Get-ADCentralAccessPolicy -Filter * -Server $dc | ? { $_.Members.Count -gt 0 } | % { $_.Name + '#' + $_.DistinguishedName }")
        End Function

        ''' <summary>Names of the central access rules that are members of the policy.</summary>
        Public Function GetallAvailableCARforCAP(ByVal DomainController As String, ByVal PolicyName As String) As List(Of String)
            Return RunDACQuery(DomainController, PolicyName, "", "(Get-ADCentralAccessPolicy -Identity $cap -Server $dc).Members | % { (Get-ADCentralAccessRule -Identity $_ -Server $dc).Name }")
        End Function

        ''' <summary>The resource condition of the rule.</summary>
        Public Function GetAvailableCARcondition(ByVal DomainController As String, ByVal RuleName As String, ByVal PolicyName As String) As List(Of String)
            Return RunDACQuery(DomainController, PolicyName, RuleName, "(Get-ADCentralAccessRule -Identity $car -Server $dc).ResourceCondition")
        End Function

        ''' <summary>The description of the rule.</summary>
        Public Function GetAvailableCARdescription(ByVal DomainController As String, ByVal RuleName As String, ByVal PolicyName As String) As List(Of String)
            Return RunDACQuery(DomainController, PolicyName, RuleName, "(Get-ADCentralAccessRule -Identity $car -Server $dc).Description")
        End Function

        ''' <summary>Every rule as "name#object guid#permissions SDDL".</summary>
        Public Function GetallAvailableCARwithpermissions(ByVal DomainController As String) As List(Of String)
            Return RunDACQuery(DomainController, "", "", "Get-ADCentralAccessRule -Filter * -Server $dc | % { $_.Name + '#' + $_.ObjectGUID + '#' + $_.CurrentAcl }")
        End Function

        Private Function RunDACQuery(ByVal DomainController As String, ByVal PolicyName As String, ByVal RuleName As String, ByVal Script As String) As List(Of String)
            Try
                Return InvokeDACScript(DomainController, PolicyName, RuleName, "Import-Module ActiveDirectory; " & Script)
            Catch ex As Exception
                NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Dynamic Access Control", "RunDACQuery")
                Return New List(Of String)
            End Try
        End Function

        Private Function InvokeDACScript(ByVal DomainController As String, ByVal PolicyName As String, ByVal RuleName As String, ByVal Script As String) As List(Of String)
            Dim result As New List(Of String)
            Using rs As Runspace = RunspaceFactory.CreateRunspace()
                rs.Open()
                rs.SessionStateProxy.SetVariable("dc", DomainController)
                rs.SessionStateProxy.SetVariable("cap", PolicyName)
                rs.SessionStateProxy.SetVariable("car", RuleName)
                Dim pipeLine1 As Pipeline = rs.CreatePipeline()
                pipeLine1.Commands.AddScript(Script)
                Dim output As Collection(Of PSObject) = pipeLine1.Invoke()
                rs.Close()
                For Each item As PSObject In output
                    If item IsNot Nothing Then result.Add(item.ToString())
                Next
            End Using
            Return result
        End Function
    End Class
End Namespace
