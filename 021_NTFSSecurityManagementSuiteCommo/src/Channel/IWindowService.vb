' Declares a Windows service control contract: actions with optional waiting, an existence check,
' custom commands, status, description and closing, with an Action_Performed event.
Imports System.Security.Principal
Imports System.ServiceProcess
Imports Microsoft.Win32
Imports System.Runtime.InteropServices

Namespace Channel
Public Interface IWindowService
    Event Action_Performed(Sender As Object, EventArgs As CustomActionDenoterArgs)

    Function PerformAction(Action As WindowServiceAction, Optional IsWaitForAction As Boolean = False) As Boolean

    Function IsExists() As Boolean

    Sub Close()

    Sub ExecuteCustomCommand(Command As Integer)

    ReadOnly Property Status As System.ServiceProcess.ServiceControllerStatus
    ReadOnly Property Description As String
End Interface
''' <summary>
''' Values start at one, so zero matches no action.
''' </summary>
Public Enum WindowServiceAction
    Start = 1
    [Stop] = 2
    Pause = 3
    [Resume] = 4
    Restart = 5
End Enum
End Namespace
