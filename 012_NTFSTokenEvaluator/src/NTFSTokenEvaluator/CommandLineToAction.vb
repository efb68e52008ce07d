' Turns the command-line arguments into a run of a ConsoleMessageParserActor. PerformAction builds
' the actor, routes its Action_Performed events to the console through ShowActionEvents, and
' returns the actor's success flag, or False after logging any exception.
Imports NTFSSecurityManagementSuiteCommon.Channel
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSChangeAuditorAnalyser

Namespace NTFSTokenEvaluator
Public Class CommandLineToAction


    Public Const ASSEMBLY_NAME As String = "TokenEvaluator"
    Private Const THIS_CLASS_NAME As String = ASSEMBLY_NAME & ".CommandLineToAction"

#Region "Private variables"
    Private m_CommandLineArguements As String()
    Private m_CommandLinePerformer As ICommandLinePerformer

#End Region

#Region "Constructor"
    Sub New(ByVal CommandLineArguements As String())

        m_CommandLineArguements = CommandLineArguements

    End Sub

#End Region

#Region "PerformAction"
    Public Function PerformAction() As Boolean

        Dim _ActionStarted As String = String.Empty

        Console.WriteLine("Please wait ...")

        Try
            m_CommandLinePerformer = New ConsoleMessageParserActor(m_CommandLineArguements)
            ' The handler is attached before the actor runs, so progress messages raised during
            ' its PerformAction reach the console.
            AddHandler m_CommandLinePerformer.Action_Performed, AddressOf ShowActionEvents
            Return m_CommandLinePerformer.PerformAction()
        Catch ex As Exception
            ' The failure is logged and reported as False rather than thrown, so the caller only
            ' ever sees a success flag.
            mGlob.WriteToLog(Err.Number, ex.Message, THIS_CLASS_NAME, "PerformUsingCommandLineArguements")
            Return False
        End Try

    End Function

    Private Sub ShowActionEvents(ByVal sender As Object, ByVal e As CustomActionDenoterArgs)

        Console.WriteLine(e.Message)

    End Sub

#End Region

End Class
End Namespace
