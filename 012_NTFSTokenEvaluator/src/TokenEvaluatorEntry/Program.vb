' Entry point that hands the command-line arguments to CommandLineToAction, maps its result to the
' process exit code (0 for success, 1 otherwise) and logs the outcome.
Imports NTFSTokenEvaluator
Imports NTFSSecurityManagementSuiteCommon

Namespace TokenEvaluatorEntry
Module Program

    Public Const ASSEMBLY_NAME As String = "TokenEvaluator"
    Private Const THIS_CLASS_NAME As String = ASSEMBLY_NAME & ".mMain"
    Private _AnalyserThread As System.Threading.Thread

    Sub Main()

        Dim CommandLineArguements() As String
        Dim ReturnValue As Boolean

        CommandLineArguements = System.Environment.GetCommandLineArgs()

        ' GetCommandLineArgs puts the executable path at index 0, so Length > 1 means at least one
        ' real argument; the whole array, path included, is passed on.
        If CommandLineArguements IsNot Nothing AndAlso CommandLineArguements.Length > 1 Then

            ReturnValue = PerformUsingCommandLineArguements(CommandLineArguements)

        End If

        ' With no arguments ReturnValue keeps its default False, so a bare run (Length 1) exits
        ' with code 1.
        If ReturnValue = True Then

            Environment.ExitCode = 0

        Else

            Environment.ExitCode = 1

        End If

        WriteToLog(Err.Number, "Operation result -" & ReturnValue, THIS_CLASS_NAME, "Main")

    End Sub

    Private Function PerformUsingCommandLineArguements(ByVal CommandLineArguements As String()) As Object

        Try

            Dim CommandLineToAction As New CommandLineToAction(CommandLineArguements)
            Return CommandLineToAction.PerformAction()

        Catch ex As Exception

            ' Exceptions become False, which Main maps to exit code 1.
            WriteToLog(Err.Number, ex.Message, THIS_CLASS_NAME, "PerformUsingCommandLineArguements")
            Return False

        End Try

    End Function

End Module
End Namespace
