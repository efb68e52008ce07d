' Builds the '|'-separated text message that describes a Windows service operation: the area, the
' resource name, the method code, then the parameters for that method. The constructor validates
' and stores the four inputs, and Interpret assembles them, checking the parameter types and
' values each method requires before appending them.
Imports NTFSSecurityManagementSuiteCommon

Namespace NTFSChangeAuditorAnalyser
Friend Class WindowServiceMessageInterpreter
    Inherits Channel.ObjectToMessageInterpreter

    Dim ri_OperableArea As Channel.ConsoleMessageInterpreterSupportedAreas
    Dim str_ResourceName As String
    Dim si_Method_Invoked As Channel.ConsoleMessageInterpreterSupportedMethods
    Dim be_ParametersForMethodCall() As Object

    Friend Sub New(ByVal TheOperableArea As Channel.ConsoleMessageInterpreterSupportedAreas, ByVal TheKeyIdentifierName As String, ByVal TheMethodName As Channel.ConsoleMessageInterpreterSupportedMethods, ByVal TheParametersForMethodCall() As Object)
        ' Comparing an enum with Nothing tests for its zero value, so an area or method of 0 is
        ' rejected as if it were missing.
        If TheOperableArea = Nothing Then
            Throw New ArgumentNullException("OperableArea")
        ElseIf String.IsNullOrEmpty(TheKeyIdentifierName) Then
            Throw New ArgumentNullException("KeyIdentifierName")
        ElseIf TheMethodName = Nothing Then
            Throw New ArgumentNullException("MethodName")
        End If
        ri_OperableArea = TheOperableArea
        str_ResourceName = TheKeyIdentifierName
        si_Method_Invoked = TheMethodName
        ' The parameter array is not checked here; Interpret relies on its length and element
        ' types.
        be_ParametersForMethodCall = TheParametersForMethodCall
    End Sub
    Public Overrides Function Interpret() As String
        Dim str_FormatedMessageToRepresentObjectMessage As System.Text.StringBuilder

        str_FormatedMessageToRepresentObjectMessage = New System.Text.StringBuilder()
        ' The three header fields are always followed by a separator, so methods without
        ' parameters end with a trailing "|".
        str_FormatedMessageToRepresentObjectMessage.Append(ri_OperableArea)
        str_FormatedMessageToRepresentObjectMessage.Append("|")
        str_FormatedMessageToRepresentObjectMessage.Append(str_ResourceName)
        str_FormatedMessageToRepresentObjectMessage.Append("|")
        str_FormatedMessageToRepresentObjectMessage.Append(si_Method_Invoked)
        str_FormatedMessageToRepresentObjectMessage.Append("|")

        Select Case si_Method_Invoked

            Case Channel.ConsoleMessageInterpreterSupportedMethods.PERFORMACTION
                'Parameters : WindowServiceAction Action, ByVal bPerformDependent As Boolean
                'Parameters Check : WindowServiceAction - Integer, bPerformDependent - Boolean
                If be_ParametersForMethodCall(0).GetType() Is GetType(Channel.WindowServiceAction) AndAlso be_ParametersForMethodCall(1).GetType() Is GetType(Boolean) Then
                    Dim ServiceAction As Integer
                    ServiceAction = CInt(be_ParametersForMethodCall(0))
                    ' Only action values 1 to 5 are encoded. For example, 0 or 6 skips to the
                    ' InvalidOperationException below.
                    If ServiceAction <= 5 AndAlso ServiceAction > 0 Then
                        str_FormatedMessageToRepresentObjectMessage.Append(ServiceAction.ToString())
                        str_FormatedMessageToRepresentObjectMessage.Append("|")
                        Dim dependentServiceToStartOrStop As Boolean
                        dependentServiceToStartOrStop = CBool(be_ParametersForMethodCall(1))
                        ' Appending a Boolean writes "True" or "False", which Boolean.Parse reads
                        ' back.
                        str_FormatedMessageToRepresentObjectMessage.Append(dependentServiceToStartOrStop)
                        Return str_FormatedMessageToRepresentObjectMessage.ToString()
                    End If
                End If

                Throw New InvalidOperationException("Signature for PerformAction doesn't matches")

            Case Channel.ConsoleMessageInterpreterSupportedMethods.ExecuteCustomCommand
                'Parameters: ByVal iCustomActionCode As Integer
                If TypeOf be_ParametersForMethodCall(0) Is Integer Then
                    Dim CustomActionCode As Integer
                    CustomActionCode = CInt(be_ParametersForMethodCall(0))
                    str_FormatedMessageToRepresentObjectMessage.Append(CustomActionCode.ToString())
                    Return str_FormatedMessageToRepresentObjectMessage.ToString()
                End If

            Case Channel.ConsoleMessageInterpreterSupportedMethods.Install, Channel.ConsoleMessageInterpreterSupportedMethods.UnInstall, Channel.ConsoleMessageInterpreterSupportedMethods.Repair
                ' These methods carry no parameters, so the header alone forms the message.
                Return str_FormatedMessageToRepresentObjectMessage.ToString()

        End Select
        ' Reached for methods with no branch above or for an ExecuteCustomCommand with a parameter
        ' of the wrong type.
        Return String.Empty
    End Function

End Class
End Namespace
