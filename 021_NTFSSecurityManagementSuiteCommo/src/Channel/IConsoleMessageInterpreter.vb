' Declares an interpreter that returns a string, plus enums naming the methods and areas it
' supports.
Namespace Channel
Public Interface IConsoleMessageInterpreter
    Function Interpret() As String
End Interface
''' <summary>
''' Values start at one, so a default zero matches no member.
''' </summary>
Public Enum ConsoleMessageInterpreterSupportedMethods
    PerformAction = 1
    ExecuteCustomCommand = 2
    Install = 3
    UnInstall = 4
    Repair = 5
End Enum
Public Enum ConsoleMessageInterpreterSupportedAreas
    Service = 1
    Installer = 2
End Enum
End Namespace
