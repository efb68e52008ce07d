Imports System.Windows.Forms

Namespace Global.Pelvera.Windows.Application.UI

    ''' <summary>What a wizard page allows: the buttons a NavigatorBase host enables for it.</summary>
    Public Interface IWizardViewTransition
        ReadOnly Property SupportsBack As Boolean
        ReadOnly Property SupportsCancel As Boolean
        ReadOnly Property SupportsFinish As Boolean
        ReadOnly Property SupportsNext As Boolean
        ReadOnly Property ValidateOnBack As Boolean
    End Interface

    ''' <summary>
    ''' One page of a wizard: Load fills it when it is shown, Validate checks it before the wizard
    ''' leaves it (FormViewError shows what is wrong), Save keeps its input, Deactivate runs when
    ''' another page takes its place.
    ''' </summary>
    Public Class FormView
        Inherits UserControl

        Protected WithEvents FormViewError As New ErrorProvider()

        Public Sub New()
            Me.New(String.Empty)
        End Sub

        Public Sub New(ByVal viewName As String)
            MyBase.New()
            Me.ViewName = viewName
            FormViewError.ContainerControl = Me
        End Sub

        Public Property ViewName As String
        Public Property Title As String = String.Empty
        Public Property Description As String = String.Empty
        Public Property IsDirty As Boolean
        Public Property Navigator As NavigatorBase

        Public Overridable Shadows Function Validate() As Boolean
            Return True
        End Function

        Public Overridable Shadows Sub Load()
        End Sub

        Public Overridable Sub Save()
            IsDirty = False
        End Sub

        Public Overridable Sub Deactivate()
        End Sub

    End Class

    ''' <summary>
    ''' Runs a wizard inside a panel: Initialize queues the page names in ViewNames, CreateFormView
    ''' makes each page, and the host's buttons call MoveNext, MoveBack and Finish. With
    ''' IsWelcomeViewAttached a welcome page showing the first page's title comes first.
    ''' </summary>
    Public MustInherit Class NavigatorBase

        Private ReadOnly mContainer As Panel
        Private mCurrent As LinkedListNode(Of String)
        Private ReadOnly mViews As New Dictionary(Of String, FormView)
        Private Const WELCOME_VIEW As String = "Welcome"

        Public Event ViewChanged As EventHandler

        Protected Sub New(ByVal containerPanel As Panel)
            mContainer = containerPanel
        End Sub

        Public ReadOnly Property ViewNames As New LinkedList(Of String)
        Public Property IsWelcomeViewAttached As Boolean

        Protected MustOverride Function CreateFormView(ByVal viewName As String) As FormView
        Protected MustOverride Sub Initialize()

        Public ReadOnly Property CurrentView As FormView
            Get
                If mCurrent Is Nothing Then Return Nothing
                Return mViews(mCurrent.Value)
            End Get
        End Property

        ''' <summary>The current page's transitions; a page without them allows Next, Back and Cancel.</summary>
        Private ReadOnly Property CurrentTransition As IWizardViewTransition
            Get
                Return TryCast(CurrentView, IWizardViewTransition)
            End Get
        End Property

        Public ReadOnly Property CanMoveBack As Boolean
            Get
                Return mCurrent IsNot Nothing AndAlso mCurrent.Previous IsNot Nothing AndAlso (CurrentTransition Is Nothing OrElse CurrentTransition.SupportsBack)
            End Get
        End Property

        Public ReadOnly Property CanMoveNext As Boolean
            Get
                Return mCurrent IsNot Nothing AndAlso mCurrent.Next IsNot Nothing AndAlso (CurrentTransition Is Nothing OrElse CurrentTransition.SupportsNext)
            End Get
        End Property

        Public ReadOnly Property CanFinish As Boolean
            Get
                Return CurrentTransition IsNot Nothing AndAlso CurrentTransition.SupportsFinish
            End Get
        End Property

        Public ReadOnly Property CanCancel As Boolean
            Get
                Dim objTransition As IWizardViewTransition = TryCast(CurrentView, IWizardViewTransition)
                Return objTransition Is Nothing OrElse objTransition.SupportsCancel
            End Get
        End Property

        Public ReadOnly Property NextViewName As String
            Get
                If mCurrent Is Nothing OrElse mCurrent.Next Is Nothing Then Return String.Empty
                Return mCurrent.Next.Value
            End Get
        End Property

        Public ReadOnly Property PreviousViewName As String
            Get
                If mCurrent Is Nothing OrElse mCurrent.Previous Is Nothing Then Return String.Empty
                Return mCurrent.Previous.Value
            End Get
        End Property

        Public Sub Start()
            ViewNames.Clear()
            Initialize()
            If IsWelcomeViewAttached AndAlso ViewNames.Count > 0 Then
                Dim objWelcome As New FormView(WELCOME_VIEW)
                Dim strTitle As String = View(ViewNames.First.Value).Title
                objWelcome.Controls.Add(New Label With {.Text = "This wizard takes you through: " & strTitle & "." & vbCrLf & vbCrLf & "Click Next to continue.", .Dock = DockStyle.Fill, .Padding = New Padding(12)})
                mViews(WELCOME_VIEW) = objWelcome
                ViewNames.AddFirst(WELCOME_VIEW)
            End If
            If ViewNames.Count > 0 Then Show(ViewNames.First)
        End Sub

        Private Function View(ByVal strName As String) As FormView
            If Not mViews.ContainsKey(strName) Then mViews(strName) = CreateFormView(strName)
            Return mViews(strName)
        End Function

        Private Sub Show(ByVal objNode As LinkedListNode(Of String))
            If CurrentView IsNot Nothing Then CurrentView.Deactivate()
            mContainer.Controls.Clear()
            mCurrent = objNode
            Dim objView As FormView = View(objNode.Value)
            objView.Navigator = Me
            objView.Dock = DockStyle.Fill
            mContainer.Controls.Add(objView)
            objView.Load()
            RaiseEvent ViewChanged(Me, EventArgs.Empty)
        End Sub

        Public Function MoveNext() As Boolean
            If Not CanMoveNext OrElse Not CurrentView.Validate() Then Return False
            CurrentView.Save()
            Show(mCurrent.Next)
            Return True
        End Function

        Public Function MoveBack() As Boolean
            If Not CanMoveBack Then Return False
            Dim objTransition As IWizardViewTransition = TryCast(CurrentView, IWizardViewTransition)
            If objTransition IsNot Nothing AndAlso objTransition.ValidateOnBack AndAlso Not CurrentView.Validate() Then Return False
            Show(mCurrent.Previous)
            Return True
        End Function

        ''' <summary>Validates the current page and saves every page shown; False keeps the wizard open.</summary>
        Public Function Finish() As Boolean
            If Not CanFinish OrElse Not CurrentView.Validate() Then Return False
            For Each objView As FormView In mViews.Values
                objView.Save()
            Next
            Return True
        End Function

    End Class

End Namespace
