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
            Try
                Dim rs As Runspace = RunspaceFactory.CreateRunspace()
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
            End Try
        End Sub
    End Class
End Namespace
