Namespace NTFSSecurityManagementSuiteTaskCleaner

    ''' <summary>
    ''' What the uninstall wizard removes; filled by the cleanup options page and carried out by the
    ''' wizard on Finish.
    ''' </summary>
    Friend Class CleanupSettings
        Public Property CleanupScheduleTasks As Boolean
        Public Property CleanupStoredProfiles As Boolean
        Public Property CleanupWorkerFiles As Boolean
        Public Property UninstallProduct As Boolean
        Public Property CleanUpEntireDatabase As Boolean
    End Class

End Namespace
