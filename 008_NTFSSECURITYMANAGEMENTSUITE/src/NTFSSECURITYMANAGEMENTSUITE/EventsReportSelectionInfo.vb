' Holds the selection for an events report as plain get/set properties, with no checks or
' conversion between them. The from and to dates and the event ID are kept as strings exactly as
' assigned, so any parsing or range ordering is up to the caller. Both flags start False and both
' lists start empty, so a new instance is an uncancelled selection with no filters.
Namespace NTFSSECURITYMANAGEMENTSUITE
Public Class EventsReportSelectionInfo

    Private msFromDate As String
    Private msToDate As String
    Private msEventID As String
    Private mbIsDialogCanceled As Boolean
    Private mbSearchEntireDB As Boolean
    ''' <summary>
    ''' The list is created with the object, so callers can Add to it without assigning one first.
    ''' </summary>
    Private mcolHostShareSettings As New Collections.Generic.List(Of NTFSChangeAuditorDataCom.HostShareSettings)
    Private mListUsers As New System.Collections.Generic.List(Of String)

    Public Property SearchEntireDB() As Boolean
        Get
            Return mbSearchEntireDB
        End Get
        Set(ByVal Value As Boolean)
            mbSearchEntireDB = Value
        End Set
    End Property

    Public Property FromDate() As String
        Get
            Return msFromDate
        End Get
        Set(ByVal Value As String)
            msFromDate = Value
        End Set
    End Property

    Public Property ToDate() As String
        Get
            Return msToDate
        End Get
        Set(ByVal Value As String)
            msToDate = Value
        End Set
    End Property

    Public Property EventID() As String
        Get
            Return msEventID
        End Get
        Set(ByVal Value As String)
            msEventID = Value
        End Set
    End Property


    Public Property HostShareSettings() As Collections.Generic.List(Of NTFSChangeAuditorDataCom.HostShareSettings)
        Get
            Return mcolHostShareSettings
        End Get
        Set(ByVal Value As Collections.Generic.List(Of NTFSChangeAuditorDataCom.HostShareSettings))
            ' The setter stores the caller's list itself, not a copy, so later changes to that
            ' list show through this property; the same holds for UsersList.
            mcolHostShareSettings = Value
        End Set
    End Property

    Public Property IsDialogCancelled() As Boolean
        Get
            Return mbIsDialogCanceled
        End Get
        Set(ByVal Value As Boolean)
            mbIsDialogCanceled = Value
        End Set
    End Property

    Public Property UsersList() As Collections.Generic.List(Of String)
        Get
            Return mListUsers
        End Get
        Set(value As Collections.Generic.List(Of String))
            mListUsers = value
        End Set
    End Property
End Class
End Namespace
