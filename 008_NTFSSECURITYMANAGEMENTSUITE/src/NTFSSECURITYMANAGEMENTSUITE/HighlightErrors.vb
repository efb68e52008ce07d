' Shows error entries in a checked list box, checks the ones passed in as a delimited string, and
' on OK puts the checked entries back into ItemsToSelect, joined with the same delimiter. The
' select-all check box and the per-item check handler keep each other in step. The item handler
' detaches the select-all handler while it updates the box, so that it does not re-check or clear
' every item. Most handlers log exceptions through WriteToLog instead of rethrowing. A separate
' comparer sorts list view items by the text of one column, ascending or descending.
Imports NTFSSecurityManagementSuiteCommon.mGlob

Namespace NTFSSECURITYMANAGEMENTSUITE

Public Class HighlightErrors
    Private Const HIGHLIGHT_DATA As String = "HighlightData"
    Property ItemsToSelect As String = String.Empty
    ''' <summary>
    ''' Delimiter used both to join entries in PrepareModifiedItems and to split them in
    ''' CheckSelectedErrors, so an entry containing it would come back as two entries.
    ''' </summary>
    Const modifiedItemKey As String = "#@@#"
    Private Sub HighlightError_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

    End Sub

    Private Sub HighlightData_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            ' Only entries already present in ErrorsListBox when the form loads can be checked
            ' here.
            CheckSelectedErrors()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, HIGHLIGHT_DATA, "cmdCancel_click")
        End Try
    End Sub
    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub
    Sub New(ByVal SelectedItems As String)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ItemsToSelect = SelectedItems
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        Try
            ' With nothing checked, the dialog stays open and ItemsToSelect keeps its previous
            ' value.
            If ((ErrorsListBox.CheckedItems.Count > 0)) Then
                ItemsToSelect = PrepareModifiedItems()
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
                Me.Close()
            Else
                MessageBox.Show("Select an item to proceed", "PelveraNTFSSecurityManagementSuite", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, HIGHLIGHT_DATA, "cmdok_click")
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        Try
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, HIGHLIGHT_DATA, "cmdCancel_click")
        End Try
    End Sub
   
    Private Sub chkSelectAllCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectAllCheckBox.CheckedChanged
        Try
            If SelectAllCheckBox.Checked Then
                SetAllItemsStatus(True)
            Else
                SetAllItemsStatus(False)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, HIGHLIGHT_DATA, "chkselectallcheckedchanged")
        End Try
    End Sub
    ''' <summary>
    ''' Each SetItemChecked raises ItemCheck, which recomputes the select-all state. With zero items
    ''' both counts are 0, so the box ends up checked even when Status is False.
    ''' </summary>
    Public Sub SetAllItemsStatus(ByVal Status As Boolean)
        Try
            For j = 0 To ErrorsListBox.Items.Count - 1
                ErrorsListBox.SetItemChecked(j, Status)
            Next
            If ErrorsListBox.CheckedItems.Count = ErrorsListBox.Items.Count Then
                SelectAllCheckBox.Checked = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, HIGHLIGHT_DATA, "SetAllItemsStatus")
        End Try
    End Sub
    Private Sub chklbErrors_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles ErrorsListBox.ItemCheck

        ErrorsListBox.Update()
        ' CheckedItems does not yet include the change being made during ItemCheck, so the count
        ' is adjusted by the pending value. Example: three items with two checked; checking the
        ' third gives 2 + 1 = 3, which equals the item count, so select-all becomes checked.
        Dim checkedCount As Integer = ErrorsListBox.CheckedItems.Count
        If e.CurrentValue = CheckState.Unchecked AndAlso e.NewValue <> CheckState.Unchecked Then
            checkedCount += 1
        ElseIf e.CurrentValue <> CheckState.Unchecked AndAlso e.NewValue = CheckState.Unchecked Then
            checkedCount -= 1
        End If
        ' Detaching prevents the Checked assignment from running SetAllItemsStatus. Otherwise
        ' unchecking one of three items would clear all of them.
        RemoveHandler SelectAllCheckBox.CheckedChanged, AddressOf chkSelectAllCheckedChanged
        If (checkedCount = ErrorsListBox.Items.Count) Then
            SelectAllCheckBox.Checked = True
        Else
            SelectAllCheckBox.Checked = False
        End If
        AddHandler SelectAllCheckBox.CheckedChanged, AddressOf chkSelectAllCheckedChanged

    End Sub

    Public Function PrepareModifiedItems() As String
        Dim DirectoryArray As New List(Of String)
        Dim DirectoryPath
        Try

            If ErrorsListBox.CheckedItems.Count > 0 Then
                For Each DirectoryPath In ErrorsListBox.CheckedItems
                    DirectoryArray.Add(DirectoryPath.ToString)
                Next
            End If


        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, HIGHLIGHT_DATA, "PrepareModifiedItems")
        End Try
        ' An empty list yields an empty string; items "A" and "B" yield "A#@@#B".
        Return String.Join(modifiedItemKey, DirectoryArray)
    End Function

    Public Sub CheckSelectedErrors()
        Try
            Dim DirectoryArray As New List(Of String)
            If Not String.IsNullOrEmpty(ItemsToSelect) Then
                ' RemoveEmptyEntries drops blank segments caused by doubled or trailing
                ' delimiters.
                DirectoryArray = ItemsToSelect.Split({modifiedItemKey}, StringSplitOptions.RemoveEmptyEntries).ToList
                If DirectoryArray IsNot Nothing Then
                    For i = 0 To ErrorsListBox.Items.Count - 1
                        ' Matching is exact and case-sensitive against each item's text.
                        If DirectoryArray.Contains(ErrorsListBox.Items(i)) Then
                            ErrorsListBox.SetItemChecked(i, True)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, HIGHLIGHT_DATA, "CheckSelectedErrors")
        End Try
    End Sub
End Class


''' <summary>
''' Orders ListView items by the text of one sub-item column. The parameterless constructor leaves
''' the order at SortOrder.None, which sorts ascending.
''' </summary>
Public Class ListViewItemComparer
    Implements IComparer
    Private ThisColumn As Integer = 0
    Private viewOrder As SortOrder

    Public Sub New()
        ThisColumn = 0
    End Sub
    Public Sub New(ByVal column As Integer, ByVal SortType As SortOrder)
        ThisColumn = column
        viewOrder = SortType
    End Sub
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        If viewOrder = SortOrder.Descending Then

            ' Negating the culture-sensitive comparison reverses the order. The column index must
            ' exist in the SubItems of both items.
            Compare = -String.Compare(DirectCast(x, ListViewItem).SubItems(ThisColumn).Text, DirectCast(y, ListViewItem).SubItems(ThisColumn).Text)
        Else
            Compare = String.Compare(DirectCast(x, ListViewItem).SubItems(ThisColumn).Text, DirectCast(y, ListViewItem).SubItems(ThisColumn).Text)
        End If
    End Function

End Class
End Namespace
