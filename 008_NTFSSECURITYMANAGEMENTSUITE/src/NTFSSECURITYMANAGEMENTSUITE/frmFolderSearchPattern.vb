' Collects two sets of search pattern strings, "start" and "end", each typed into a text box and
' kept in its own list view. The caller fills the list views before showing the form, Load copies
' them into the two public lists, and the caller reads those lists after the dialog closes. OK
' replaces both lists with empty ones and, when at least one pattern exists, sets an accepted
' flag. That flag makes FormClosing refill the lists from the list views in display order. The
' Add, Remove and Reset handlers keep each side's Remove and Reset buttons enabled only while that
' list view has items.
Namespace NTFSSECURITYMANAGEMENTSUITE
Public Class frmFolderSearchPattern
    Private mSearchStartString As String = String.Empty
    Public Property SearchStartString As String
        Get
            Return Me.mSearchStartString
        End Get
        Set(ByVal value As String)
            Me.mSearchStartString = value
        End Set
    End Property
    Private mSearchEndString As String = String.Empty
    Public Property SearchEndString As String
        Get
            Return Me.mSearchEndString
        End Get
        Set(ByVal value As String)
            Me.mSearchEndString = value
        End Set
    End Property
    ''' <summary>
    ''' The getter hands out this list itself, so the caller sees whatever Load or FormClosing put
    ''' into it; it starts empty and is replaced by Load and by OK.
    ''' </summary>
    Private mSearchStartStringList As New List(Of String)
    Public Property SearchStartStringList As List(Of String)
        Get
            Return Me.mSearchStartStringList
        End Get
        Set(ByVal value As List(Of String))
            Me.mSearchStartStringList = value
        End Set
    End Property
    Private mSearchEndStringList As New List(Of String)
    Public Property SearchEndStringList As List(Of String)
        Get
            Return Me.mSearchEndStringList
        End Get
        Set(ByVal value As List(Of String))
            Me.mSearchEndStringList = value
        End Set
    End Property

    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        ' Fresh lists are needed because FormClosing only appends: with "a" copied in by Load and
        ' "b" added by the user, OK yields "a","b" rather than "a","a","b".
        SearchStartStringList = New List(Of String)
        SearchEndStringList = New List(Of String)
        ' With both list views empty the dialog stays open and the accepted flag stays False.
        If StartListView.Items.Count = 0 And EndListView.Items.Count = 0 Then
            MsgBox("Add at least one search pattern", MsgBoxStyle.Information, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
        Else
            mAccepted = True
            Me.Close()
        End If
    End Sub
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    Private Sub btnReset_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnReset.Click
        If StartListView.Items.Count > 0 Then
            StartListView.Items.Clear()
        End If
        Me.UpdateStartSearchButtons()
    End Sub

    ''' <summary>
    ''' Removes only the first selected item. With nothing selected, the first click just selects
    ''' the last item, so a second click removes it.
    ''' </summary>
    Private Sub btnRemove_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnRemove.Click
        If StartListView.Items.Count > 0 Then
            If StartListView.SelectedItems.Count > 0 Then
                StartListView.Items.RemoveAt(StartListView.SelectedItems(0).Index)
            Else
                StartListView.Items(StartListView.Items.Count - 1).Selected = True
            End If
        End If
        ' If any item is still selected after the removal, the last item is selected as well.
        If StartListView.SelectedItems.Count > 0 Then
            StartListView.Items(StartListView.Items.Count - 1).Selected = True
        End If
        Me.UpdateStartSearchButtons()
    End Sub
    ''' <summary>
    ''' Called after Remove and Reset so these buttons stay disabled while the list view has nothing
    ''' to act on.
    ''' </summary>
    Private Sub UpdateStartSearchButtons()
        If StartListView.Items.Count = 0 Then
            btnRemove.Enabled = False
            btnReset.Enabled = False
        Else
            btnRemove.Enabled = True
            btnReset.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Same remove-or-select logic as the start list's Remove handler, applied to the end list
    ''' view.
    ''' </summary>
    Private Sub btnEndRemove_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnEndRemove.Click
        If EndListView.Items.Count > 0 Then
            If EndListView.SelectedItems.Count > 0 Then
                EndListView.Items.RemoveAt(EndListView.SelectedItems(0).Index)
            Else
                EndListView.Items(EndListView.Items.Count - 1).Selected = True
            End If
        End If
        If EndListView.SelectedItems.Count > 0 Then
            EndListView.Items(EndListView.Items.Count - 1).Selected = True
        End If
        Me.UpdateEndSearchButtons()
    End Sub

    ''' <summary>
    ''' Clears every end pattern at once, then disables this side's Remove and Reset buttons through
    ''' the update call.
    ''' </summary>
    Private Sub btnEndReset_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnEndReset.Click
        If EndListView.Items.Count > 0 Then
            EndListView.Items.Clear()
        End If
        Me.UpdateEndSearchButtons()
    End Sub
    Private Sub UpdateEndSearchButtons()
        If EndListView.Items.Count = 0 Then
            btnEndRemove.Enabled = False
            btnEndReset.Enabled = False
        Else
            btnEndRemove.Enabled = True
            btnEndReset.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Whitespace-only text is ignored; otherwise the text is added as typed, untrimmed, and the
    ''' box is cleared and refocused for the next entry.
    ''' </summary>
    Private Sub btnAddStart_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles AddStartButton.Click
        Dim LStr_Search As String = String.Empty
        If Not String.IsNullOrWhiteSpace(StartTextBox.Text) Then
            LStr_Search = StartTextBox.Text
            StartListView.Items.Add(LStr_Search)
            btnRemove.Enabled = True
            btnReset.Enabled = True
            StartTextBox.Text = String.Empty
            StartTextBox.Focus()
        End If
        ' Runs even when nothing was added, so the last item ends up selected either way.
        If StartListView.Items.Count > 0 Then
            StartListView.Items(StartListView.Items.Count - 1).Selected = True
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the start-pattern Add handler for the end-pattern list view and its buttons.
    ''' </summary>
    Private Sub btnAddEnd_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles AddEndButton.Click
        Dim LStr_Search As String = String.Empty
        If Not String.IsNullOrWhiteSpace(EndTextBox.Text) Then
            LStr_Search = EndTextBox.Text
            EndListView.Items.Add(LStr_Search)
            btnEndRemove.Enabled = True
            btnEndReset.Enabled = True
            EndTextBox.Text = String.Empty
            EndTextBox.Focus()
        End If
        If EndListView.Items.Count > 0 Then
            EndListView.Items(EndListView.Items.Count - 1).Selected = True
        End If
    End Sub

    Private Sub txtStartString_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles StartTextBox.TextChanged
        ' The button is enabled only while the trimmed text is non-empty; the click handler still
        ' re-checks with IsNullOrWhiteSpace before adding anything.
        AddStartButton.Enabled = Not (Len(Trim(StartTextBox.Text)) = 0)
    End Sub

    Private Sub txtEndString_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles EndTextBox.TextChanged
        AddEndButton.Enabled = Not (Len(Trim(EndTextBox.Text)) = 0)
    End Sub
    ''' <summary>
    ''' Shared loop counter for the copy loops in Load and FormClosing.
    ''' </summary>
    Private mItemIndex As Integer = 0
    ''' <summary>
    ''' Set only by OK after its check passes; FormClosing reads it to tell OK apart from Cancel or
    ''' the title-bar button.
    ''' </summary>
    Private mAccepted As Boolean = False
    ''' <summary>
    ''' Runs on every close, but acts only after OK; Cancel and the title-bar button keep the lists as Load took them. It appends each list view
    ''' item, in display order, to the lists currently held. Nothing is cleared here, so the lists
    ''' must be replaced beforehand to avoid carrying over earlier entries.
    ''' </summary>
    Private Sub frmFolderSearchPattern_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If Not mAccepted Then
            Return
        End If
        ' Cleared at once so a later close that does not come from OK does not append the patterns
        ' again.
        mAccepted = False
        If StartListView.Items.Count <> 0 Then
            For mItemIndex = 0 To StartListView.Items.Count - 1
                SearchStartStringList.Add(StartListView.Items(mItemIndex).Text)
            Next
        End If
        If EndListView.Items.Count <> 0 Then
            For mItemIndex = 0 To EndListView.Items.Count - 1
                SearchEndStringList.Add(EndListView.Items(mItemIndex).Text)
            Next
        End If
        SearchStartStringList = SearchStartStringList
        SearchEndStringList = SearchEndStringList
    End Sub

    ''' <summary>
    ''' The caller fills the list views before showing the dialog; the lists start as those
    ''' patterns, so Cancel hands them back unchanged.
    ''' </summary>
    Private Sub frmFolderSearchPattern_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Load
        ' Replacing the lists here means the caller's earlier list objects are never filled by
        ' this dialog.
        SearchStartStringList = New List(Of String)
        SearchEndStringList = New List(Of String)
        For mItemIndex = 0 To StartListView.Items.Count - 1
            SearchStartStringList.Add(StartListView.Items(mItemIndex).Text)
        Next
        For mItemIndex = 0 To EndListView.Items.Count - 1
            SearchEndStringList.Add(EndListView.Items(mItemIndex).Text)
        Next
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

    End Sub


End Class
End Namespace
