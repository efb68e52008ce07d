Imports NTFSSecurityManagementSuiteCommon.Channel

Namespace NtfsSecurityReports
''' <summary>
''' The program's own constants. The rest of what the code calls AppConstants lives in the common
''' library's mVariables.
''' </summary>
Public Module AppConstants

    Public Enum EntryAction
        Unknown
        Add
        Edit
        Remove
        ShowProperties
    End Enum

    ''' <summary>Which stored settings an AlertSettingsNotifier watches.</summary>
    Public Enum SettingsSection
        AlertSettings
        DomainSettings
        DatabaseSettings
    End Enum

    Public Enum ListViewEnhanceMode
        DefaultEnhance
        DefaultEnhanceWithScrollBars
        ColumnSizeToBeDefined
    End Enum

    Public Interface IListenerChangeWatcher
        Sub CheckForChanges(ByVal FinalListenerMissionDetails As List(Of ListenerMissionSettings), ByRef IsStarted As Boolean)
    End Interface

    Public Interface IDeletedDomainChecker
        Sub CheckForChanges(ByVal FinalDomainDetails As List(Of String), ByRef IsStarted As Boolean)
    End Interface

    Public Interface IServiceRestarter
        Sub RestartService()
    End Interface

    ''' <summary>False while a report window is being placed, True otherwise.</summary>
    Public IsLocationChanged As Boolean

    ''' <summary>Evaluation computers by name, with their domain.</summary>
    Public EvalComputers As New Dictionary(Of String, String)

End Module
End Namespace
