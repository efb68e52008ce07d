Imports System.Windows.Forms

Namespace Global.Pelvera.Windows.Application.UI

    ''' <summary>
    ''' Tells the wizard host which of its buttons a page allows.
    ''' </summary>
    Public Interface IWizardViewTransition
        ReadOnly Property SupportsCancel As Boolean
        ReadOnly Property SupportsFinish As Boolean
        ReadOnly Property SupportsBack As Boolean
        ReadOnly Property SupportsNext As Boolean
        ReadOnly Property ValidateOnBack As Boolean
    End Interface

    ''' <summary>
    ''' One wizard page. The host shows Title and Description above it; Validate decides whether the
    ''' page may be left, and Save copies its controls into the settings it was given.
    ''' </summary>
    Public Class FormView
        Inherits UserControl

        Protected Friend FormViewError As New ErrorProvider

        Public Sub New()
        End Sub

        Public Sub New(ByVal viewName As String)
            Me.ViewName = viewName
        End Sub

        Public ReadOnly Property ViewName As String
        Public Property Title As String = String.Empty
        Public Property Description As String = String.Empty
        Public Property IsDirty As Boolean
        Public Property Navigator As NavigatorBase

        Public Overridable Shadows Function Validate() As Boolean
            Return True
        End Function

        Public Overridable Sub Save()
            IsDirty = False
        End Sub
    End Class

    ''' <summary>
    ''' Runs the pages named in ViewNames, in that order, inside the host's panel.
    ''' </summary>
    Public MustInherit Class NavigatorBase

        Protected ViewNames As New LinkedList(Of String)
        Private ReadOnly _containerPanel As Panel
        Private _currentNode As LinkedListNode(Of String)

        Public Sub New(ByVal containerPanel As Panel)
            _containerPanel = containerPanel
        End Sub

        Protected MustOverride Function CreateFormView(ByVal viewName As String) As FormView
        Protected MustOverride Sub Initialize()

        Public ReadOnly Property CurrentView As FormView

        Public ReadOnly Property NextViewName As String
            Get
                If _currentNode Is Nothing OrElse _currentNode.Next Is Nothing Then Return String.Empty
                Return _currentNode.Next.Value
            End Get
        End Property

        Public ReadOnly Property PreviousViewName As String
            Get
                If _currentNode Is Nothing OrElse _currentNode.Previous Is Nothing Then Return String.Empty
                Return _currentNode.Previous.Value
            End Get
        End Property

        ''' <summary>Queues the pages and shows the first one.</summary>
        Public Sub Start()
            Initialize()
            _currentNode = ViewNames.First
            _CurrentView = CreateFormView(_currentNode.Value)
            _CurrentView.Navigator = Me
            _CurrentView.Dock = DockStyle.Fill
            _containerPanel.Controls.Clear()
            _containerPanel.Controls.Add(_CurrentView)
        End Sub
    End Class

End Namespace
