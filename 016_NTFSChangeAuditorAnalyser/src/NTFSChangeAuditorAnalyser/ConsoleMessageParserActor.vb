' Turns the second command-line argument, a '|'-separated string, into an operation on an
' installed Windows service. The constructor splits that argument once. PerformAction reads the
' first field as an area, and for the service area OperateInstalledWindowsService parses the
' resource name, the method code and any trailing action data before calling the matching
' WindowsService wrapper method. Events raised by the wrapper are raised again through this
' class's own Action_Performed, so a listener attached to this object sees the service's progress.
' Errors are written to the log, and four exception types are also shown in a message box.
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.Channel
Imports System.ServiceProcess
Imports System.ComponentModel

Namespace NTFSChangeAuditorAnalyser
Public Class ConsoleMessageParserActor
    Implements ICommandLinePerformer
    ''' <summary>
    ''' Passed to WriteToLog as the class that logged the entry.
    ''' </summary>
    Private str_LocalClassName As String = "ConsoleMessageParserActor"


    Private str_CommandLineArguements() As String
    ''' <summary>
    ''' Fields of the second argument: index 0 is the area, 1 the resource name, 2 the method code,
    ''' and 3 onward the action data.
    ''' </summary>
    Private str_CMDLineArgsSplittedBySeparator() As String

    Sub New(ByVal CommandLineArguements() As String)
        str_CommandLineArguements = CommandLineArguements
        SplitCommandLineArguements()
    End Sub
    Private Sub SplitCommandLineArguements()
        ' Only the argument at index 1 is parsed. With fewer than two arguments the split array
        ' stays Nothing.
        If Not str_CommandLineArguements Is Nothing AndAlso str_CommandLineArguements.Length > 1 Then
            str_CMDLineArgsSplittedBySeparator = str_CommandLineArguements(1).Split("|"c)
        End If
    End Sub
    Public Function PerformAction() As Boolean Implements ICommandLinePerformer.PerformAction
        Dim oArea As ConsoleMessageInterpreterSupportedAreas

        ' CInt on a non-numeric field throws InvalidCastException, which is not caught here.
        oArea = CType(CInt(str_CMDLineArgsSplittedBySeparator(0)), ConsoleMessageInterpreterSupportedAreas)

        Select Case oArea

            Case ConsoleMessageInterpreterSupportedAreas.Service
                Return OperateInstalledWindowsService()

            ' Areas other than Service do nothing and report False.
            Case Else
                Return False

        End Select
    End Function
    ''' <summary>
    ''' Returns True only after a wrapper call completes without an exception. An unknown method, a
    ''' wrong field count or any caught exception gives False.
    ''' </summary>
    Private Function OperateInstalledWindowsService() As Boolean
        Dim oArea As ConsoleMessageInterpreterSupportedMethods
        Dim str_ResourceName As String = String.Empty
        Dim str_ActionData() As String
        Dim nts_WindowService As NTFSChangeAuditorUtility.WindowsService = Nothing
        Dim str_ErrorMsg As String = String.Empty

        If FetchActionDataFromCMDLineArgsForService(str_ResourceName, oArea, str_ActionData) = True Then

            nts_WindowService = New NTFSChangeAuditorUtility.WindowsService(str_ResourceName)
            ' Relays wrapper events to this object's Action_Performed, so callers need not hold
            ' the wrapper.
            AddHandler nts_WindowService.Action_Performed, AddressOf WindowService_ActionPerformed
            Try

                Select Case oArea
                    Case ConsoleMessageInterpreterSupportedMethods.PERFORMACTION
                        ' PERFORMACTION needs exactly two data fields. For example,
                        ' "a|Svc|m|2|True" gives the action with value 2 and True for dependent
                        ' services.
                        If str_ActionData.Length = 2 Then
                            Dim wsAction As WindowServiceAction
                            Dim bPerformDependent As Boolean
                            wsAction = CType(Integer.Parse(str_ActionData(0)), WindowServiceAction)
                            bPerformDependent = Boolean.Parse(str_ActionData(1))
                            nts_WindowService.PerformAction(wsAction, bPerformDependent)
                            ' Returning from inside Try still runs the Finally block, so the
                            ' wrapper is closed.
                            Return True
                        End If

                    Case ConsoleMessageInterpreterSupportedMethods.ExecuteCustomCommand
                        ' ExecuteCustomCommand needs exactly one data field, parsed as an integer
                        ' command code.
                        If str_ActionData.Length = 1 Then
                            Dim iCustomCode As Integer
                            iCustomCode = Integer.Parse(str_ActionData(0))
                            nts_WindowService.ExecuteCustomCommand(iCustomCode)
                            Return True
                        End If
                End Select
                nts_WindowService.Close()

            Catch ex As ArgumentNullException
                ' Each of these four handlers logs the detailed exception text and also shows it
                ' to the user in an error dialog.
                str_ErrorMsg = Utilities.GetDetailedTextForException(ex)
                WriteToLog(Err.Number, str_ErrorMsg, str_LocalClassName, "OperateInstalledWindowsService - ArgumentNullException")
                MessageBox.Show(str_ErrorMsg, "NTFS Change Auditor", MessageBoxButtons.OK, MessageBoxIcon.Error)

            Catch ex As InvalidOperationException
                str_ErrorMsg = Utilities.GetDetailedTextForException(ex)
                WriteToLog(Err.Number, str_ErrorMsg, str_LocalClassName, "OperateInstalledWindowsService - InvalidOperationException")
                MessageBox.Show(str_ErrorMsg, "NTFS Change Auditor", MessageBoxButtons.OK, MessageBoxIcon.Error)

            Catch ex As ServiceProcess.TimeoutException
                str_ErrorMsg = Utilities.GetDetailedTextForException(ex)
                WriteToLog(Err.Number, str_ErrorMsg, str_LocalClassName, "OperateInstalledWindowsService - ServiceProcess.TimeoutException")
                MessageBox.Show(str_ErrorMsg, "NTFS Change Auditor", MessageBoxButtons.OK, MessageBoxIcon.Error)

            Catch ex As Win32Exception
                str_ErrorMsg = Utilities.GetDetailedTextForException(ex)
                WriteToLog(Err.Number, str_ErrorMsg, str_LocalClassName, "OperateInstalledWindowsService - Win32Exception")
                MessageBox.Show(str_ErrorMsg, "NTFS Change Auditor", MessageBoxButtons.OK, MessageBoxIcon.Error)

            Catch ex As Exception
                ' Any other exception, including a FormatException from the Parse calls, is only
                ' logged, with no dialog.
                WriteToLog(Err.Number, ex.Message, str_LocalClassName, "OperateInstalledWindowsService")

            Finally
                If Not nts_WindowService Is Nothing Then
                    nts_WindowService.Close()
                End If

            End Try
        End If
        ' Reached after a caught exception, a field-count mismatch or a method with no branch
        ' above.
        Return False
    End Function

    Private Function FetchActionDataFromCMDLineArgsForService(ByRef p_str_ResourceName As String, ByRef p_Area As ConsoleMessageInterpreterSupportedMethods, ByRef p_str_ActionData() As String) As Boolean
        p_str_ActionData = Nothing
        Try

            If FetchPrimariesFromCMDLineArgs(p_str_ResourceName, p_Area) = True Then
                ' Skip(3) keeps everything after the method code. With only three fields this is
                ' an empty array, which fails both length checks.
                p_str_ActionData = str_CMDLineArgsSplittedBySeparator.Skip(3).ToArray
                Return True
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, str_LocalClassName, "FetchActionDataFromCMDLineArgsForService")
        End Try
        Return False
    End Function

    Private Sub WindowService_ActionPerformed(ByVal sender As Object, ByVal performer_actiondetail As CustomActionDenoterArgs)
        RaiseEvent Action_Performed(sender, performer_actiondetail)
    End Sub

    ''' <summary>
    ''' The outputs are reset first, so on failure the caller sees an empty name and method 0. Fewer
    ''' than three fields raises IndexOutOfRangeException, which is logged and turned into False.
    ''' </summary>
    Private Function FetchPrimariesFromCMDLineArgs(ByRef p_str_ResourceName As String, ByRef p_Area As ConsoleMessageInterpreterSupportedMethods) As Boolean
        p_str_ResourceName = String.Empty
        p_Area = 0

        Try
            p_str_ResourceName = str_CMDLineArgsSplittedBySeparator(1)
            p_Area = CType(Integer.Parse(str_CMDLineArgsSplittedBySeparator(2)), ConsoleMessageInterpreterSupportedMethods)
            Return True

        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, str_LocalClassName, "FetchPrimariesFromCMDLineArgs")
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Raised only when the WindowsService wrapper raises its own Action_Performed.
    ''' </summary>
    Public Event Action_Performed(ByVal sender As Object, ByVal performer_actiondetail As CustomActionDenoterArgs) Implements ICommandLinePerformer.Action_Performed

End Class
End Namespace
