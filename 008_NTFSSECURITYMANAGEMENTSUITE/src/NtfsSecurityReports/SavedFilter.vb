Namespace NtfsSecurityReports
    ''' <summary>
    '''   Saved Filter Model class, used to initialise the UI on selected saved filter.
    ''' </summary>
    Friend Class SavedFilter
        ''' <summary>
        '''   Name of the ReportID
        ''' </summary>
        Public Property ReportID As String
        ''' <summary>
        ''' Defaults to SavedFilterModeNone until a saved filter sets it.
        ''' </summary>
        Public Property Mode As SavedFilter2.FilterMode = SavedFilter2.FilterMode.SavedFilterModeNone
        ''' <summary>
        '''   Key to be loaded from the collection
        ''' </summary>
        Public Property FilterName As String
        Public Property FilterTableName As String

        ''' <summary>
        ''' Load the Filter field values while intialising the filter tab from report filter properties.
        ''' </summary>
        Public Property LoadFieldValues As Boolean = True
        ''' <summary>
        ''' CommaSeparated Field List From FilterTableName
        ''' </summary>
        Public Property CommaSeparatedFieldsList As String
        ''' <summary>
        ''' Return True if any value is initialised with configuration.
        ''' </summary>
        Public Property IsDirty() As Boolean

        Public Property FieldsList As Object = Nothing
        Public Sub New()
            ' The property initializer has already set _FieldsList to Nothing before this body
            ' runs.
            If Not IsNothing(_FieldsList) Then
                _FieldsList = Nothing
            End If
        End Sub
    End Class
End Namespace
