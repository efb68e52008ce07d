' Offers a fixed set of six event IDs in a checkbox list and collects the checked ones into a
' comma-separated string. Load builds the records and hands them to PopulateEventIDInfo, which
' resets the list view's columns before adding one row per record. OK requires at least one
' checked row, appends each checked ID to _FindEventID and closes. Cancel closes without touching
' _FindEventID.
Imports NTFSSecurityManagementSuiteCommon

Namespace NTFSSECURITYMANAGEMENTSUITE
Public Class frmEventIDPicker

    ''' <summary>
    ''' Starts as the constructor's value; OK appends to it rather than replacing it.
    ''' </summary>
    Public _FindEventID As String
    Private eventRecords As New List(Of EventRecord)

    Public ReadOnly Property SelectedItemCount As Integer
        Get
            ' Counts checked boxes, not highlighted rows, since only checked rows are collected.
            Return EventListView.CheckedItems.Count
        End Get
    End Property

    Friend Sub New(ByVal evt_id As String)

        InitializeComponent()


        _FindEventID = evt_id
    End Sub

    Private Sub frmEventIDPicker_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Me.CancelButton = ButtonCancel

        ' Each record's three values become the Event ID, Description and Apply to columns.
        With eventRecords
            .Add(New EventRecord("4663", "An attempt was made to access an object.", "All folders, subfolders and files."))
            .Add(New EventRecord("4670", "Permissions on an object were changed.", "All folders, subfolders and files."))
            .Add(New EventRecord("5140", "A network share object was accessed.", "Share folders only."))
            .Add(New EventRecord("5142", "A network share object was added.", "Share folders only."))
            .Add(New EventRecord("5143", "A network share object was modified.", "Share folders only."))
            .Add(New EventRecord("5144", "A network share object was deleted.", "Share folders only."))
        End With

        PopulateEventIDInfo(eventRecords)
    End Sub

    Private Sub _ConfigureListView()
        With EventListView
            ' Clearing items and columns first keeps a second call from doubling rows or headers.
            .Items.Clear()
            .Columns.Clear()

            .View = View.Details
            .CheckBoxes = True
            .LabelEdit = False
            .HideSelection = False
            .FullRowSelect = True
            .MultiSelect = True

            .Columns.Add("", "Event ID", 55)
            .Columns.Add("", "Description", 215)
            .Columns.Add("", "Apply to", 175)
        End With
    End Sub

    Private Sub PopulateEventIDInfo(ByVal lstEvents As List(Of EventRecord))
        Dim lstItem As ListViewItem = Nothing

        Try
            _ConfigureListView()

            ' Configuration runs before this check, so a Nothing list still leaves empty columns.
            If lstEvents Is Nothing Then Exit Sub

            For Each _i As EventRecord In lstEvents
                lstItem = EventListView.Items.Add(_i.EventId)
                lstItem.SubItems.Add(_i.Description)
                lstItem.SubItems.Add(_i.ApplyTo)
            Next
        Catch ex As Exception

        End Try
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click

        If eventRecords IsNot Nothing Then eventRecords = Nothing

        Me.Close()
    End Sub
  
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles OkButton.Click

        ' The form stays open so the user can check a row.
        If SelectedItemCount = 0 Then
            MessageBox.Show("Select atleast one Event ID to proceed.", mGlob.PRODUCT_NAME, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        For Each _i As ListViewItem In EventListView.CheckedItems
            ' With "4663" from the constructor, checking 5140 and 5144 gives "4663,5140,5144";
            ' with an empty start it gives "5140,5144".
            If String.IsNullOrEmpty(_FindEventID) Then
                _FindEventID = _i.Text.ToString()
            Else
                _FindEventID = _FindEventID + "," + _i.Text.ToString()
            End If

        Next

        Me.Close()
    End Sub

#Region "Private class"
    Private Class EventRecord
        Friend EventId As String
        Friend Description As String
        Friend ApplyTo As String

        Friend Sub New(ByVal uID As String, ByVal uDescription As String, ByVal uApplicable As String)
            EventId = uID
            Description = uDescription
            ApplyTo = uApplicable
        End Sub
    End Class
#End Region

End Class
End Namespace
