' A dialog that collects two separate sets of search patterns, one for start strings and one for
' end strings, and hands them back to its caller as the two list properties. Each set has a text
' box, an add button, a list view, and remove and reset buttons, and the button states follow the
' row counts. OK is accepted only when at least one row exists in either view. It then raises a
' flag that the closing handler reads before copying the rows into the lists, while Load first
' seeds the lists from whatever rows the views already hold.
Namespace NTFSSECURITYMANAGEMENTSUITE
Public Class frmFolderSearchOption
    Dim _SearchStartString As String = String.Empty
    Dim _SearchEndString As String = String.Empty
    Dim _SearchStartStringList As List(Of String) = New List(Of String)
    Dim _SearchEndStringList As List(Of String) = New List(Of String)
    ''' <summary>
    ''' Loop counter kept as a field and shared by the Load and FormClosing copy loops.
    ''' </summary>
    Dim intIndex As Integer = 0
    Public Property SearchStartString() As String
        Get
            Return _SearchStartString
        End Get
        Set(ByVal value As String)
            _SearchStartString = value
        End Set
    End Property
    Public Property SearchEndString() As String
        Get
            Return _SearchEndString
        End Get
        Set(ByVal value As String)
            _SearchEndString = value
        End Set
    End Property
    Public Property SearchStartStringList() As List(Of String)
        Get
            Return _SearchStartStringList
        End Get
        Set(ByVal value As List(Of String))
            _SearchStartStringList = value
        End Set
    End Property
    Public Property SearchEndStringList() As List(Of String)
        Get
            Return _SearchEndStringList
        End Get
        Set(ByVal value As List(Of String))
            _SearchEndStringList = value
        End Set
    End Property
    Private Sub cmdOK_Click(ByVal e As Object, ByVal m As EventArgs) Handles cmdOK.Click
        ' Fresh empty lists are needed so the closing copy starts from nothing; without them, rows
        ' that Load already copied would appear twice.
        SearchStartStringList = New List(Of String)
        SearchEndStringList = New List(Of String)
        ' Both counts are tested, so one row in either view passes. For example, zero start rows
        ' and two end rows is accepted, while zero and zero shows the message and keeps the dialog
        ' open.
        If Me.StartListView.Items.Count = 0 And Me.EndListView.Items.Count = 0 Then
            MsgBox("Add at least one search pattern", MsgBoxStyle.Information, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
            Exit Sub
        Else
            ' FormClosing copies rows only while this flag is set.
            mAccepted = True
            Me.Close()
        End If
    End Sub

    Private Sub cmdCancel_Click(ByVal e As Object, ByVal m As EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub
    Private Sub btnReset_Click(ByVal e As Object, ByVal m As EventArgs) Handles btnReset.Click
        If Me.StartListView.Items.Count > 0 Then
            Me.StartListView.Items.Clear()
        End If
        Call ResetListIndex()
    End Sub
    ''' <summary>
    ''' With a selection, only the first selected row is removed. With rows but no selection, the
    ''' last row is only selected, so a second click removes it.
    ''' </summary>
    Private Sub btnRemove_Click(ByVal e As Object, ByVal m As EventArgs) Handles btnRemove.Click
        If Me.StartListView.Items.Count > 0 Then
            If Me.StartListView.SelectedItems.Count > 0 Then
                Me.StartListView.Items.RemoveAt(Me.StartListView.SelectedItems(0).Index)
            Else
                Me.StartListView.Items(Me.StartListView.Items.Count - 1).Selected = True
            End If
        End If
        ' Reselects the new last row so that repeated clicks keep removing from the bottom.
        If Me.StartListView.Items.Count > 0 Then
            Me.StartListView.Items(Me.StartListView.Items.Count - 1).Selected = True
        End If
        Call ResetListIndex()
    End Sub
    ''' <summary>
    ''' Enables remove and reset only while the start view has rows, so neither can act on an empty
    ''' view.
    ''' </summary>
    Private Sub ResetListIndex()
        If Me.StartListView.Items.Count = 0 Then
            btnRemove.Enabled = False
            btnReset.Enabled = False
        Else
            btnRemove.Enabled = True
            btnReset.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' Mirrors the start-list remove logic for the end-list view.
    ''' </summary>
    Private Sub btnEndRemove_Click(ByVal e As Object, ByVal m As EventArgs) Handles btnEndRemove.Click
        If Me.EndListView.Items.Count > 0 Then
            If Me.EndListView.SelectedItems.Count > 0 Then
                Me.EndListView.Items.RemoveAt(Me.EndListView.SelectedItems(0).Index)
            Else
                Me.EndListView.Items(Me.EndListView.Items.Count - 1).Selected = True
            End If
        End If
        If Me.EndListView.Items.Count > 0 Then
            Me.EndListView.Items(Me.EndListView.Items.Count - 1).Selected = True
        End If
        Call ResetListInexEnds()
    End Sub
    Private Sub btnEndReset_Click(ByVal e As Object, ByVal m As EventArgs) Handles btnEndReset.Click
        If Me.EndListView.Items.Count > 0 Then
            Me.EndListView.Items.Clear()
        End If
        Call ResetListInexEnds()
    End Sub
    ''' <summary>
    ''' Applies the same row-count rule to the end-list buttons.
    ''' </summary>
    Private Sub ResetListInexEnds()
        If Me.EndListView.Items.Count = 0 Then
            btnEndRemove.Enabled = False
            btnEndReset.Enabled = False
        Else
            btnEndRemove.Enabled = True
            btnEndReset.Enabled = True
        End If
    End Sub

    Private Sub btnAddStart_Click(ByVal e As Object, ByVal m As EventArgs) Handles AddStartButton.Click
        Dim _SearchString As String = String.Empty
        ' Blank or whitespace-only input adds nothing, but accepted text is stored untrimmed, so "
        ' abc" keeps its leading space.
        If Not String.IsNullOrWhiteSpace(Me.StartTextBox.Text) Then
            _SearchString = Me.StartTextBox.Text
            Me.StartListView.Items.Add(_SearchString)
            btnRemove.Enabled = True
            btnReset.Enabled = True
            Me.StartTextBox.Text = String.Empty
            Me.StartTextBox.Focus()
        End If
        ' Runs even when nothing was added and moves the selection to the last row, which is the
        ' row the remove button then targets.
        If Me.StartListView.Items.Count > 0 Then
            Me.StartListView.Items(Me.StartListView.Items.Count - 1).Selected = True
        End If
    End Sub

    Private Sub btnAddEnd_Click(ByVal e As Object, ByVal m As EventArgs) Handles AddEndButton.Click
        Dim _SearchString As String = String.Empty
        If Not String.IsNullOrWhiteSpace(Me.EndTextBox.Text) Then
            _SearchString = Me.EndTextBox.Text
            Me.EndListView.Items.Add(_SearchString)
            btnEndRemove.Enabled = True
            btnEndReset.Enabled = True
            Me.EndTextBox.Text = String.Empty
            Me.EndTextBox.Focus()
        End If
        If Me.EndListView.Items.Count > 0 Then
            Me.EndListView.Items(Me.EndListView.Items.Count - 1).Selected = True
        End If
    End Sub

    Private Sub CmdStartAdd_Check(ByVal e As Object, ByVal m As EventArgs) Handles StartTextBox.TextChanged
        ' Len returns the trimmed length and IIf treats any nonzero number as True. For example, "
        ' " trims to length 0 and disables the button, while "ab " gives 2 and enables it.
        Me.AddStartButton.Enabled = IIf(Len(Trim(Me.StartTextBox.Text)), True, False)
    End Sub
    Private Sub CmdEndsAdd_Check(ByVal e As Object, ByVal m As EventArgs) Handles EndTextBox.TextChanged
        Me.AddEndButton.Enabled = IIf(Len(Trim(Me.EndTextBox.Text)), True, False)
    End Sub

    ''' <summary>
    ''' Only the OK handler sets this flag, and the closing handler clears it.
    ''' </summary>
    Private mAccepted As Boolean = False
    ''' <summary>
    ''' This runs on every close, but acts only after OK; Cancel and the title bar keep the lists as
    ''' Load took them. It copies rows in display order.
    ''' </summary>
    Private Sub frmFolderSearchOption_FormClosing(ByVal e As Object, ByVal m As FormClosingEventArgs) Handles Me.FormClosing
        If Not mAccepted Then
            Return
        End If
        ' Clearing the flag here means a later close of the same instance copies nothing unless OK
        ' is clicked again.
        mAccepted = False
        If Me.StartListView.Items.Count <> 0 Then
            ' Rows are appended to the empty lists that the OK handler created, which is why that
            ' reset must come first.
            For intIndex = 0 To Me.StartListView.Items.Count - 1
                SearchStartStringList.Add(Me.StartListView.Items(intIndex).Text)
            Next
        End If

        If Me.EndListView.Items.Count <> 0 Then
            For intIndex = 0 To Me.EndListView.Items.Count - 1
                SearchEndStringList.Add(Me.EndListView.Items(intIndex).Text)
            Next
        End If
        SearchStartStringList = SearchStartStringList
        SearchEndStringList = SearchEndStringList
    End Sub

    ''' <summary>
    ''' The caller fills the list views before showing the dialog; the lists start as those
    ''' patterns, so Cancel hands them back unchanged.
    ''' </summary>
    Private Sub frmFolderSearchOption_Load(ByVal e As Object, ByVal m As EventArgs) Handles Me.Load
        ' The lists are replaced instead of appended to, so showing the same instance again does
        ' not stack old entries.
        SearchStartStringList = New List(Of String)
        SearchEndStringList = New List(Of String)
        ' On an empty view the bound Count - 1 is -1, so the loop body never runs and the list
        ' stays empty.
        For intIndex = 0 To Me.StartListView.Items.Count - 1
            SearchStartStringList.Add(Me.StartListView.Items(intIndex).Text)
        Next
        For intIndex = 0 To Me.EndListView.Items.Count - 1
            SearchEndStringList.Add(Me.EndListView.Items(intIndex).Text)
        Next
    End Sub
End Class
End Namespace
