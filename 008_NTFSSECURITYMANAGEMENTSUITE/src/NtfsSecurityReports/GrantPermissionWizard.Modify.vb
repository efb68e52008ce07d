Namespace NtfsSecurityReports
Partial Friend Class GrantPermissionWizard
    ''' <summary>Set by the modify screen when it opens the wizard for one share (as the C# twin holds them).</summary>
    Public Property IsLoadfromModify As Boolean
        Get
            Return _IsLoadfromModify
        End Get
        Set(ByVal value As Boolean)
            _IsLoadfromModify = value
        End Set
    End Property

    Public Property Modifysharename As String
        Get
            Return _Modifysharename
        End Get
        Set(ByVal value As String)
            _Modifysharename = value
        End Set
    End Property
End Class
End Namespace
