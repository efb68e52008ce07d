Namespace Channel.BaseClasses
    ''' <summary>How a connection obtains the name of its domain controller.</summary>
    Public Interface IDCInputOption
        Property DCInputOption As DomainControllerNameInputOptionEnum
    End Interface
End Namespace
