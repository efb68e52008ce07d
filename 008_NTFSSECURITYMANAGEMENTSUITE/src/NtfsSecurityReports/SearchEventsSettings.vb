Namespace NTFSSECURITYMANAGEMENTSUITE
    ''' <summary>
    ''' A saved event search template (Settings\SearchEventsTemplatesSettings.xml): host names
    ''' separated by "|", event IDs by ",", and the date range unless the whole database is searched.
    ''' </summary>
    Public Class SearchEventsSettings
        Public Property ReportName As String
        Public Property SelectEntireDB As Boolean
        Public Property StartDate As Date
        Public Property ToDate As Date
        Public Property EventIDs As String
        Public Property HostNames As String
    End Class
End Namespace
