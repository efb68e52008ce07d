' Declares starting and stopping event listening; only stopping reports Boolean success.
Namespace Channel
Public Interface IEventLogListener
    Sub StartListeningForEvents()
    Function StopListeningEvents() As Boolean
End Interface
End Namespace
