' Stand-in for System.Management.Automation.Runspaces.Pipeline and Runspace.CreatePipeline, which the
' PowerShell Standard reference assemblies (the only PowerShell package for net48 served here) leave
' out. It runs the pipeline's commands through the PowerShell class in the given runspace.
Imports System.Collections.ObjectModel
Imports System.Runtime.CompilerServices

Namespace System.Management.Automation.Runspaces
    Public Class Pipeline
        Private ReadOnly _shell As PowerShell

        Friend Sub New(ByVal rs As Runspace)
            _shell = PowerShell.Create()
            _shell.Runspace = rs
        End Sub

        Public ReadOnly Property Commands As CommandCollection
            Get
                Return _shell.Commands.Commands
            End Get
        End Property

        Public ReadOnly Property HadErrors As Boolean
            Get
                Return _shell.HadErrors
            End Get
        End Property

        Public Function Invoke() As Collection(Of PSObject)
            Return _shell.Invoke()
        End Function
    End Class

    Public Module RunspacePipeline
        <Extension()>
        Public Function CreatePipeline(ByVal rs As Runspace) As Pipeline
            Return New Pipeline(rs)
        End Function
    End Module
End Namespace
