' Collects two lists of search patterns, a start list and an end list, in a dialog and hands them
' to the caller through the list properties. Each side has a text box, an add button and a list
' view with remove and reset buttons. The enabled state of those buttons follows the view's item
' count. The caller reads SearchStartStringList and SearchEndStringList after the form closes.
' They are filled only in the FormClosing handler, which copies the text of each list view item in
' display order.
Imports NTFSSecurityManagementSuiteCommon

Namespace NTFSSECURITYMANAGEMENTSUITE
Public Class frmReplaceFolderSearchOption
    ''' <summary>
    ''' Backing fields for the single-string properties. Nothing in this form sets them, so they
    ''' hold whatever the caller assigns and are empty by default.
    ''' </summary>
    Private searchStart As String = String.Empty, searchEnd As String = String.Empty
    Public Property SearchStartString() As String
        Get
            Return searchStart
        End Get
        Set(value As String)
            searchStart = value
        End Set
    End Property

    Public Property SearchEndString() As String
        Get
            Return searchEnd
        End Get
        Set(value As String)
            searchEnd = value
        End Set
    End Property

    ''' <summary>
    ''' The list is returned by reference, so a caller holding it sees the items appended at
    ''' closing. OK replaces it with a new list, so a reference taken before OK is not filled.
    ''' </summary>
    Private startStrings As List(Of String) = New List(Of String)

    Public Property SearchStartStringList() As List(Of String)
        Get
            Return startStrings
        End Get
        Set(value As List(Of String))
            startStrings = value
        End Set
    End Property

    Private endStrings As List(Of String) = New List(Of String)

    Public Property SearchEndStringList() As List(Of String)
        Get
            Return endStrings
        End Get
        Set(value As List(Of String))
            endStrings = value
        End Set
    End Property


    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        ' Fresh lists are created before validation, so earlier contents are dropped even when the
        ' check below fails. FormClosing then fills these new lists. Cancel skips this step, so
        ' closing by Cancel appends the view items onto whatever the lists already held.
        SearchStartStringList = New List(Of String)
        SearchEndStringList = New List(Of String)
        ' The check passes with at least one pattern on either side. An empty start list with one
        ' end pattern is accepted.
        If StartStringsView.Items.Count = 0 And EndStringsView.Items.Count = 0 Then
            MsgBox("Add at least one search pattern", MsgBoxStyle.Information, mVariables.GStr_MsgCap)
            Exit Sub
        End If
        Me.Close()
    End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    Private Sub btnReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReset.Click
        If StartStringsView.Items.Count > 0 Then
            StartStringsView.Items.Clear()
        End If
        UpdateStartButtons()
    End Sub

    Private Sub btnRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemove.Click
        If StartStringsView.Items.Count > 0 Then
            ' Removes the first selected item. With nothing selected, the click only selects the
            ' last item, so a second click removes it. For example, with A, B, C and nothing
            ' selected, the first click selects C, and the second removes C and selects B.
            If StartStringsView.SelectedItems.Count > 0 Then
                StartStringsView.Items.RemoveAt(StartStringsView.SelectedItems.Item(0).Index)
            Else
                StartStringsView.Items(StartStringsView.Items.Count - 1).Selected = True
            End If
        End If
        ' Reselecting the last remaining item keeps a target ready for the next Remove click.
        If StartStringsView.Items.Count > 0 Then
            StartStringsView.Items(StartStringsView.Items.Count - 1).Selected = True
        End If
        UpdateStartButtons()
    End Sub

    ''' <summary>
    ''' Keeps Remove and Reset enabled only while the start view has items. The end side mirrors
    ''' this in UpdateEndButtons.
    ''' </summary>
    Private Sub UpdateStartButtons()
        If StartStringsView.Items.Count = 0 Then
            btnRemove.Enabled = False
            btnReset.Enabled = False
        Else
            btnRemove.Enabled = True
            btnReset.Enabled = True
        End If
    End Sub

    Private Sub btnEndRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEndRemove.Click
        If EndStringsView.Items.Count > 0 Then
            ' Same remove-or-select-last behaviour as the start side, applied to the end view.
            If EndStringsView.SelectedItems.Count > 0 Then
                EndStringsView.Items.RemoveAt(EndStringsView.SelectedItems.Item(0).Index)
            Else
                EndStringsView.Items(EndStringsView.Items.Count - 1).Selected = True
            End If
        End If
        If EndStringsView.Items.Count > 0 Then
            EndStringsView.Items(EndStringsView.Items.Count - 1).Selected = True
        End If
        UpdateEndButtons()
    End Sub

    Private Sub btnEndReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEndReset.Click
        If EndStringsView.Items.Count > 0 Then
            EndStringsView.Items.Clear()
        End If
        UpdateEndButtons()
    End Sub

    Private Sub UpdateEndButtons()
        If EndStringsView.Items.Count = 0 Then
            btnEndRemove.Enabled = False
            btnEndReset.Enabled = False
        Else
            btnEndRemove.Enabled = True
            btnEndReset.Enabled = True
        End If
    End Sub

    Private Sub btnAddStart_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles AddStartButton.Click
        Dim pattern As String = String.Empty
        ' The text is added as typed, without trimming, and duplicates are not checked, so the
        ' same pattern can appear twice.
        If String.IsNullOrWhiteSpace(StartSearchTextBox.Text) = False Then
            pattern = StartSearchTextBox.Text
            StartStringsView.Items.Add(pattern)
            btnRemove.Enabled = True
            btnReset.Enabled = True
            StartSearchTextBox.Text = String.Empty
            StartSearchTextBox.Focus()
        End If
        If StartStringsView.Items.Count > 0 Then
            StartStringsView.Items(StartStringsView.Items.Count - 1).Selected = True
        End If
    End Sub

    Private Sub btnAddEnd_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles AddEndButton.Click
        Dim pattern As String = String.Empty
        If String.IsNullOrWhiteSpace(EndSearchTextBox.Text) = False Then
            pattern = EndSearchTextBox.Text
            EndStringsView.Items.Add(pattern)
            btnEndRemove.Enabled = True
            btnEndReset.Enabled = True
            EndSearchTextBox.Text = String.Empty
            EndSearchTextBox.Focus()
        End If
        If EndStringsView.Items.Count > 0 Then
            EndStringsView.Items(EndStringsView.Items.Count - 1).Selected = True
        End If
    End Sub

    Private Sub txtStarts_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles StartSearchTextBox.TextChanged
        ' VB Trim strips only spaces, while the add handlers test IsNullOrWhiteSpace. Text holding
        ' only a tab therefore enables Add, yet clicking it adds nothing.
        AddStartButton.Enabled = Len(Trim(StartSearchTextBox.Text)) <> 0
    End Sub

    Private Sub txtEnds_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles EndSearchTextBox.TextChanged
        AddEndButton.Enabled = Len(Trim(EndSearchTextBox.Text)) <> 0
    End Sub

    ''' <summary>
    ''' Form-level loop counter shared by both copy loops in FormClosing.
    ''' </summary>
    Dim itemIndex As Integer = 0
    Private Sub frmCriteria_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If StartStringsView.Items.Count <> 0 Then
            ' Runs on every close, whether by OK, Cancel or the window's close box, and copies
            ' item text in view order.
            For itemIndex = 0 To StartStringsView.Items.Count - 1
                SearchStartStringList.Add(StartStringsView.Items(itemIndex).Text)
            Next
        End If
        If EndStringsView.Items.Count <> 0 Then
            For itemIndex = 0 To EndStringsView.Items.Count - 1
                SearchEndStringList.Add(EndStringsView.Items(itemIndex).Text)
            Next
        End If
        SearchStartStringList = SearchStartStringList
        SearchEndStringList = SearchEndStringList
    End Sub

End Class
End Namespace
