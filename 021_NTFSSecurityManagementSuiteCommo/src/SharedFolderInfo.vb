' Carries the settings for processing one shared folder. These cover its name, whether and how
' deep to descend into subfolders, a suffix, change tracking, and references to the list views,
' grid view and collection holding the source and apply-to folders. Each property reads or writes
' one field directly, with no validation. No setter marks the object dirty, so IsDirty and
' NumberOfItemsModified change only when callers set them. The constructor runs
' InitiallizeVariables, which calls InitializeInstanceVariables to apply defaults.
Imports System.Windows.Forms

Public Class SharedFolderInfo

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''' Declaration of Member variables ''''''''''''''''''''''''''''
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private m_SharedFolderName As String
    ''' <summary>
    ''' Defaults to True through InitializeInstanceVariables, the only field here whose default
    ''' differs from its type default.
    ''' </summary>
    Private m_IncludeSubFolders As Boolean
    Private m_TraverseFolders As Boolean
    ''' <summary>
    ''' Depth as a Short, 0 by default; nothing here keeps it non-negative or ties it to
    ''' IncludeSubFolders.
    ''' </summary>
    Private m_SubFolderLevel As Short
    Private m_SubFolderLevelVulnerabilities As Short
    ''' <summary>
    ''' The Upto, Only, After and LeafNodes flags are independent booleans that all start False, and
    ''' setting one does not clear the others.
    ''' </summary>
    Private m_SubFolderLevelUpto As Boolean
    Private m_SubFolderLevelOnly As Boolean
    Private m_SubFolderLevelAfter As Boolean
    Private m_SubFolderLevelLeafNodes As Boolean
    Private m_SuffixValue As String
    Private m_IsDirty As Boolean
    ''' <summary>
    ''' As a Short it holds values up to 32767, and it is never updated automatically when other
    ''' properties change.
    ''' </summary>
    Private m_NumberOfItemsModified As Short
    Private m_ParentListview As ListView
    Private m_SourceListView As ListView
    Private m_SourceGridView As DataGridView
    ''' <summary>
    ''' Exposed as SharedFoldersListCollection; despite the field name, it holds a Collection rather
    ''' than a dictionary.
    ''' </summary>
    Private m_ParentDictionary As Collection
    Private m_isSOXReport As Boolean

    ''' <summary>
    ''' Restates type defaults for most fields and changes only IncludeSubFolders, to True.
    ''' TraverseFolders, the level flags, SubFolderLevelVulnerabilities, SuffixValue,
    ''' NumberOfItemsModified and IsSOXReport are not touched here and keep their type defaults.
    ''' </summary>
    Private Sub InitializeInstanceVariables()
        m_SharedFolderName = Nothing
        m_IncludeSubFolders = True
        m_SubFolderLevel = 0
        m_IsDirty = False
        m_ParentListview = Nothing
        m_ParentDictionary = Nothing
        m_SourceListView = Nothing
        m_SourceGridView = Nothing
    End Sub


    Public Property SharedFolderName() As String
        Get
            Return m_SharedFolderName
        End Get
        Set
            m_SharedFolderName = Value
        End Set
    End Property

    Public Property IncludeSubFolders() As Boolean
        Get
            Return m_IncludeSubFolders
        End Get
        Set
            m_IncludeSubFolders = Value
        End Set
    End Property

    Public Property TraverseFolders() As Boolean
        Get
            Return m_TraverseFolders
        End Get
        Set
            m_TraverseFolders = Value
        End Set
    End Property

    Public Property SubFolderLevel() As Short
        Get
            Return m_SubFolderLevel
        End Get
        Set
            m_SubFolderLevel = Value
        End Set
    End Property
    Public Property SubFolderLevelVulnerabilities() As Short
        Get
            Return m_SubFolderLevelVulnerabilities
        End Get
        Set
            m_SubFolderLevelVulnerabilities = Value
        End Set
    End Property

    Public Property SubFolderLevelUpto() As Boolean
        Get
            Return m_SubFolderLevelUpto
        End Get
        Set
            m_SubFolderLevelUpto = Value
        End Set
    End Property

    Public Property SubFolderLevelOnly() As Boolean
        Get
            Return m_SubFolderLevelOnly
        End Get
        Set
            m_SubFolderLevelOnly = Value
        End Set
    End Property

    Public Property SubFolderLevelAfter() As Boolean
        Get
            Return m_SubFolderLevelAfter
        End Get
        Set
            m_SubFolderLevelAfter = Value
        End Set
    End Property

    Public Property SubFolderLevelLeafNodes() As Boolean
        Get
            Return m_SubFolderLevelLeafNodes
        End Get
        Set
            m_SubFolderLevelLeafNodes = Value
        End Set
    End Property

    Public Property SuffixValue() As String
        Get
            Return m_SuffixValue
        End Get
        Set
            m_SuffixValue = Value
        End Set
    End Property

    Public Property IsDirty() As Boolean
        Get
            Return m_IsDirty
        End Get
        Set
            m_IsDirty = Value
        End Set
    End Property

    Public Property NumberOfItemsModified() As Short
        Get
            Return m_NumberOfItemsModified
        End Get
        Set
            m_NumberOfItemsModified = Value
        End Set
    End Property

    ''' <summary>
    ''' Backed by m_ParentListview, the same field ClearListReferences resets.
    ''' </summary>
    Public Property ApplyToSharedFoldersListview() As ListView
        Get
            Return m_ParentListview
        End Get
        Set
            m_ParentListview = Value
        End Set
    End Property
    Public Property SharedFoldersListCollection() As Collection
        Get
            Return m_ParentDictionary
        End Get
        Set(value As Collection)
            m_ParentDictionary = value
        End Set
    End Property
    Public Property SourceSharedFoldersListview() As ListView
        Get
            Return m_SourceListView
        End Get
        Set
            m_SourceListView = Value
        End Set
    End Property

    Public Property SourceSharedFoldersDataGridView() As DataGridView
        Get
            Return Me.m_SourceGridView
        End Get
        Set(value As DataGridView)
            Me.m_SourceGridView = value
        End Set
    End Property


    Public Property IsSOXReport() As Boolean
        Get
            Return Me.m_isSOXReport
        End Get
        Set(value As Boolean)
            Me.m_isSOXReport = value
        End Set
    End Property


    ''' <summary>
    ''' Only forwards to InitializeInstanceVariables; New calls it once, so defaults are applied
    ''' once per instance.
    ''' </summary>
    Private Sub InitiallizeVariables()
        InitializeInstanceVariables()

    End Sub

    Public Sub New()
        InitiallizeVariables()
    End Sub

    ''' <summary>
    ''' Sets the apply-to list view, the folder collection and the source list view back to Nothing,
    ''' while the source grid view reference stays set.
    ''' </summary>
    Private Sub ClearListReferences()
        m_ParentListview = Nothing
        m_ParentDictionary = Nothing
        m_SourceListView = Nothing

    End Sub

End Class
