' Queues one wizard view name, "AccountSelection", and builds that view on request from the user
' profile info held here, set at construction or through the property.
Imports Pelvera.Windows.Application.UI
Namespace NTFSSuiteDomainScanner
Public Class ExportWizardNavigator
    Inherits NavigatorBase
    Dim _exportName As String
    Dim _message As String
    Dim _userProfile As UserProfile
    Dim _UserProfileInfo As UserProfileInfo

    Public Sub New(ByVal containerPanel As Panel, ByVal objUserInfo As UserProfileInfo)
        MyBase.New(containerPanel)
        IsWelcomeViewAttached = True
        _UserProfileInfo = objUserInfo
    End Sub

    Public Property UserProfInfoObject() As UserProfileInfo
        Get
            Return _UserProfileInfo
        End Get
        Set(ByVal Value As UserProfileInfo)
            _UserProfileInfo = Value
        End Set
    End Property

    Protected Overrides Function CreateFormView(ByVal viewName As String) As FormView
        Dim Form As FormView = Nothing
        ' Any name other than "AccountSelection" yields Nothing, so only the name queued in
        ' Initialize produces a view.
        Select Case viewName
            Case "AccountSelection"
                ' The property is read when the view is built, so a value set after construction
                ' still reaches it.
                Form = New AccountSelection(viewName, UserProfInfoObject)
        End Select
        Return Form
    End Function

    Protected Overrides Sub Initialize()
        ViewNames.AddLast("AccountSelection")
    End Sub
End Class
End Namespace
