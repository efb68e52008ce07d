' Lets the user build or edit a saved report filter as a list of text conditions and save it
' through SavedFilter2. The caller fills gAdvFilterInfo before showing the form. Load shows the
' filter name, and the first Activated event copies mode, table and report ID into a new
' SavedFilter2, fills the field combo and, in edit mode, loads the existing conditions. Each
' condition row after the first starts with a four-character joiner, "AND " or "OR  ", and the
' bracket tools, refreshUI and IsValidFilter all depend on that width. OK checks the brackets,
' saves, and reports the result back through gAdvFilterInfo.IsDirty.
Namespace NtfsSecurityReports
Friend Class AdvancedFilterForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Must be assigned by the caller before the form loads, since Load and Activated read it
    ''' without a check; the form writes FilterName and IsDirty back into it as its result.
    ''' </summary>
    Public gAdvFilterInfo As SavedFilter

    Private Const mClassName As String = "frmAdvancedFilter"

    Private mIsFilterModified As Boolean
    ''' <summary>
    ''' Makes the setup in Activated run only on the first activation; Load resets it to False.
    ''' </summary>
    Private mFormInitialized As Boolean

    ''' <summary>
    ''' Created on the first activation and released when the form closes; field, operator and
    ''' condition loading and the final save all go through it.
    ''' </summary>
    Private mISAFFilter As SavedFilter2
    Private mIsTableChanging As Boolean

    ''' <summary>
    ''' Only a True argument sets mIsTableChanging; False leaves it at its default of False.
    ''' </summary>
    Public Sub New(ByRef blnIsTableChanging As Boolean)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        If blnIsTableChanging = True Then
            mIsTableChanging = True
        End If

    End Sub

    Private Sub frmAdvancedFilter_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated

        Try
            ' Activated fires every time the form regains focus, so without this guard the combo
            ' and conditions would be loaded again.
            If mFormInitialized Then
                Exit Sub
            End If
            mFormInitialized = True
            Me.Refresh()

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            mISAFFilter = New SavedFilter2

            With gAdvFilterInfo

                mISAFFilter.Mode = .Mode
                mISAFFilter.FilterTable = .FilterTableName
                ' ReportID is converted to Integer first, then cast to the AuditReportType enum
                ' that SavedFilter2 expects.
                mISAFFilter.ReportID = CType(CInt(.ReportID), ReportHelpers.AuditReportType)

            End With

            'Load the Available Fields Combo And List Box
            If gAdvFilterInfo.Mode = SavedFilter2.FilterMode.SavedFilterModeNew Then

                Call mISAFFilter.LoadFieldsToCombo(Me.cboField, gAdvFilterInfo.FieldsList)

            ElseIf gAdvFilterInfo.Mode = SavedFilter2.FilterMode.SavedFilterModeEdit Then

                Call mISAFFilter.LoadFieldsToCombo(Me.cboField, gAdvFilterInfo.FieldsList)
                ' The saved conditions fill ConditionsList, and refreshUI then sets the button and
                ' toolbar state to match them.
                Call mISAFFilter.LoadFilterConditions(gAdvFilterInfo.FilterName, CType(CInt(gAdvFilterInfo.ReportID), ReportHelpers.AuditReportType), Me.ConditionsList)
                Call Me.refreshUI()

                'Show the Removal of a Saved Filter's Conditions On Screen
                If Me.ConditionsList.Items.Count > 0 Then
                    Me.cmdOR.Enabled = True
                End If

            End If
            If Me.cboField.Items.Count > 0 Then
                ' Selecting index 0 raises cboField_SelectedIndexChanged, which treats index 0 as
                ' no field chosen and empties the operator combo.
                Me.cboField.SelectedIndex = 0
            End If
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        Catch ex As System.Exception

            ' A failure while loading is shown and logged, and the form stays open with whatever
            ' was loaded before the error.
            MessageBox.Show(Me, ex.Message, "NTFS Change Auditor", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Call NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, ex.Message, mClassName, "frmfilterActivated")

        End Try

    End Sub

    Private Sub frmAdvancedFilter_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        mIsFilterModified = False
        mFormInitialized = False

        If gAdvFilterInfo.Mode = SavedFilter2.FilterMode.SavedFilterModeEdit Then
            Me.txtFilterName.Text = gAdvFilterInfo.FilterName
        End If

    End Sub

    Private Sub frmAdvancedFilter_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        Dim cancel As Boolean = eventArgs.Cancel
        Dim unloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason
        ' Cancel is passed back unchanged, so closing is never blocked; only a close with
        ' CloseReason.None clears IsDirty here.
        If unloadMode = System.Windows.Forms.CloseReason.None Then
            gAdvFilterInfo.IsDirty = False
        End If
        eventArgs.Cancel = cancel

    End Sub

    Private Sub frmAdvFilter_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        If Not mISAFFilter Is Nothing Then
            mISAFFilter = Nothing
        End If

    End Sub

    Private Sub cboField_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboField.SelectedIndexChanged

        Dim columnName As String = String.Empty
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ' Index 0 counts as no field chosen, so the operators and the value are cleared instead of
        ' loaded.
        If Me.cboField.SelectedIndex <> 0 Then
            columnName = Me.cboField.SelectedItem.ToString()

            Me.ValueTextBox.Text = ""
            ' The comparison ignores case; these two columns get operator set 7 and every other
            ' column gets set 201, the same split used when a condition is added.
            If String.Compare(columnName, "[Change made on]", True) = 0 OrElse String.Compare(columnName, "[Logon/Logoff Time]", True) = 0 Then
                Call mISAFFilter.LoadFilterOperatorsToCombo(Me.cboOperator, 7)
            Else
                Call mISAFFilter.LoadFilterOperatorsToCombo(Me.cboOperator, 201)
            End If
        Else
            cboOperator.Items.Clear()
            Me.ValueTextBox.Text = String.Empty
        End If
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        If Me.cboOperator.Items.Count > 0 Then
            Me.cboOperator.SelectedIndex = 0
        End If

    End Sub

    Private Sub lstConditions_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ConditionsList.Click
        Call refreshUI()
    End Sub

    Private Sub filterControls_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles open.Click, closeFilter.Click, delopen.Click, delclose.Click, delete.Click, clear.Click

        ' All six toolbar items share this handler, which picks the action by the item's Name.
        Dim item As System.Windows.Forms.ToolStripItem = DirectCast(eventSender, System.Windows.Forms.ToolStripItem)

        Dim strText As String
        Dim iIndex As Short = CShort(Me.ConditionsList.SelectedIndex)

        ' refreshUI disables these items when the list is empty, so a row normally exists here;
        ' with no selection, the first row is edited.
        If iIndex = -1 Then
            iIndex = 0
        End If

        strText = Me.ConditionsList.Items(iIndex).ToString()

        Select Case item.Name

            'open filter expression condition
            Case "open"

                If iIndex = 0 Then
                    strText = "(" & strText
                Else
                    ' Later rows keep their four-character joiner in front, so the bracket goes
                    ' after it: "OR  [Path] = 'x'" becomes "OR  ([Path] = 'x'".
                    strText = strText.Insert(4, "(")
                End If
                Me.ConditionsList.Items.Item(iIndex) = strText

                'close filter expressions
            Case "closeFilter"

                Me.ConditionsList.Items.Item(iIndex) = strText & ")"

                'remove filter expression open bracket
            Case "delopen"

                If iIndex = 0 Then

                    If strText.Substring(0, 1) = "(" Then
                        strText = strText.Remove(0, 1)
                    End If

                Else

                    ' Position 4 is the first character after the joiner, the same spot where
                    ' "open" inserts the bracket.
                    If strText.Substring(4, 1) = "(" Then
                        strText = strText.Remove(4, 1)
                    End If

                End If

                Me.ConditionsList.Items.Item(iIndex) = strText

            Case "delclose"

                'remove filter expression closing bracket
                If strText.Substring(strText.Length - 1) = ")" Then
                    strText = strText.Remove(strText.Length - 1)
                End If

                Me.ConditionsList.Items.Item(iIndex) = strText

                'delete filter
            Case "delete"

                ' This uses the real SelectedIndex rather than iIndex, so nothing is removed when
                ' no row is selected.
                If ConditionsList.Items.Count > 0 And ConditionsList.SelectedIndex >= 0 Then
                    Me.ConditionsList.Items.RemoveAt(Me.ConditionsList.SelectedIndex)
                End If

                'clear filter
            Case "clear"

                Me.ConditionsList.Items.Clear()
                Me.ConditionsList.Refresh()

        End Select

        Call Me.refreshUI()
        ' Every toolbar action, including clear, refreshes the UI and marks the filter as
        ' modified.
        mIsFilterModified = True

    End Sub

    Private Sub txtFilterName_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtFilterName.KeyPress

        Dim KeyAscii As Integer = AscW(eventArgs.KeyChar)
        ' A key with character code 124 is replaced by code 0 and marked handled, so it never
        ' reaches the filter name.
        If KeyAscii = 124 Then
            KeyAscii = 0
        End If

        eventArgs.KeyChar = ChrW(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If

    End Sub

    Private Sub cmdOR_AND_AddFilter_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOR.Click, cmdAdd.Click

        ' TabIndex is read late-bound from the sender; a value of 62 joins the new row with "AND
        ' ", and any other value joins it with "OR  ".
        Dim ctlIndex As Short = CShort(eventSender.TabIndex)
        Dim canAddFilter As Boolean
        Dim columnName As String = String.Empty
        Dim columnType As Short = 0
        Dim headerString As String

        ' Index 0 counts as no field chosen, as in cboField_SelectedIndexChanged.
        If Me.cboField.SelectedIndex = 0 Then
            MessageBox.Show("Select a field.", "NTFS Change Auditor", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        canAddFilter = True

        If ctlIndex = 62 Then

            Me.cmdAdd.Text = "&AND to Filter"

        End If

        Me.cmdOR.Enabled = True

        headerString = String.Empty

        If ConditionsList.Items.Count <> 0 Then
            ' The first row gets no joiner. "OR" is padded with two spaces so both joiners are
            ' four characters wide, which the bracket tools and IsValidFilter rely on.
            headerString = CStr(IIf(ctlIndex = 62, "AND ", "OR  "))
        End If
        headerString = String.Concat(headerString, Me.cboField.Text, Space(1), Me.cboOperator.Text, Space(1))

        'Condition Criteria
        If (InStr(Me.cboOperator.Text, "Null")) = 0 Then

            'get the type of the selected record
            columnName = Me.cboField.SelectedItem.ToString()

            'check whether the selected field is a date type or not 
            '(1) if text type quotes should be included
            '(2) if date type empty value should be negated
            '(3)else generate query and put it into the list box
            If String.Compare(columnName, "[Change made on]", True) = 0 OrElse String.Compare(columnName, "[Logon/Logoff Time]", True) = 0 Then
                columnType = 7
            Else
                columnType = 201
            End If

            ' This block is reached only for operators that do not contain "Null"; those rows end
            ' after the operator. Text values are wrapped by mGlob.Quotes, and date values must
            ' pass IsDate and are wrapped in # signs.
            Select Case columnType
                Case 201
                    headerString = headerString & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(Me.ValueTextBox.Text)
                Case 7
                    If Not String.IsNullOrEmpty(Trim(Me.ValueTextBox.Text)) Then
                        canAddFilter = IsDate(Trim(Me.ValueTextBox.Text))
                        If canAddFilter Then
                            headerString = headerString & "#" & Me.ValueTextBox.Text & "#"
                        Else
                            MessageBox.Show("Enter a valid date.", "NTFS Change Auditor", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        End If
                    Else
                        canAddFilter = False
                        MessageBox.Show("Enter a valid date.", "NTFS Change Auditor", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End If
                Case Else
                    headerString = headerString & Me.ValueTextBox.Text
            End Select

        End If

        ' A failed date check leaves the list unchanged; the warning has already been shown.
        If canAddFilter Then
            Me.ConditionsList.Items.Add(headerString)
            Me.ConditionsList.SelectedIndex = Me.ConditionsList.Items.Count - 1
            Call Me.refreshUI()
            mIsFilterModified = True
        End If

        Call Me.refreshUI()

    End Sub

    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click

        If IsValidFilter() = False Then Exit Sub

        ' TrimEnd with an empty character array removes trailing white space.
        Dim filterName As String = Me.txtFilterName.Text.TrimEnd(New Char() {}).ToString()
        gAdvFilterInfo.FilterName = filterName
        ' The name is stored in gAdvFilterInfo before saving, so it changes even when SaveFilter
        ' returns False. In that case the form stays open and IsDirty is not touched.
        If mISAFFilter.SaveFilter(filterName, Me.ConditionsList, Me.cboField, gAdvFilterInfo.CommaSeparatedFieldsList) Then

            mISAFFilter.SavedFilterName = filterName
            gAdvFilterInfo.IsDirty = True
            Me.Close()

        End If

    End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        ' Cancel marks the filter as not dirty so the caller knows nothing was saved.
        gAdvFilterInfo.IsDirty = False
        Close()
    End Sub

    ''' <summary>
    ''' Keeps the buttons in step with the list: the Add button becomes "AND to Filter" once a row
    ''' exists, and the bracket-removal items are enabled only when the current row has a bracket to
    ''' remove.
    ''' </summary>
    Private Sub refreshUI()

        Dim iIndex As Short = CShort(Me.ConditionsList.SelectedIndex)

        If iIndex = -1 Then
            iIndex = 0
        End If

        If Me.ConditionsList.Items.Count > 0 Then
            Me.cmdAdd.Text = "&AND to Filter"
            Me.cmdOR.Enabled = True
        Else
            Me.cmdOR.Enabled = False
            Me.cmdAdd.Text = "&Add to Filter"
        End If

        Me.tbrFilter.Items("clear").Enabled = Me.ConditionsList.Items.Count > 0
        Me.tbrFilter.Items("delete").Enabled = Me.ConditionsList.Items.Count > 0
        Me.tbrFilter.Items("open").Enabled = Me.ConditionsList.Items.Count > 0
        Me.tbrFilter.Items("closeFilter").Enabled = Me.ConditionsList.Items.Count > 0

        If Me.ConditionsList.Items.Count = 0 Then
            Me.tbrFilter.Items("delclose").Enabled = False
            Me.tbrFilter.Items("delopen").Enabled = False
            Exit Sub
        End If

        ' Both branches give the same row, because iIndex is already 0 when the index is 0.
        Dim strText As String = CStr(IIf(iIndex = 0, CStr(Me.ConditionsList.Items.Item(0)), CStr(Me.ConditionsList.Items.Item(iIndex))))

        If iIndex > 0 Then
            ' For later rows the opening bracket is looked for after the four-character joiner,
            ' matching where "open" inserts it.
            Me.tbrFilter.Items("delopen").Enabled = strText.Substring(4, 1) = "("
        Else
            Me.tbrFilter.Items("delopen").Enabled = strText.Substring(0, 1) = "("
        End If

        Me.tbrFilter.Items("delclose").Enabled = strText.Substring(strText.Length - 1) = ")"

    End Sub

    ''' <summary>
    ''' Counts brackets over all rows together, so only the totals must match, not their order. For
    ''' example, "([A] = 'x'" followed by "OR  [B] = 'y')" gives one opening and one closing bracket
    ''' and passes.
    ''' </summary>
    Public Function IsValidFilter() As Boolean

        Dim isError As Boolean
        Dim openCount As Short
        Dim closeCount As Short = 0
        Dim firstIndex As Integer = 0
        Dim lastIndex As Short = CShort((Me.ConditionsList.Items.Count - 1))
        Dim index As Short 'Non clause index
        Dim headerString As String

        For index = CShort(firstIndex) To lastIndex
            If Not isError Then
                headerString = Me.ConditionsList.Items.Item(index).ToString()
                If index > 0 Then
                    ' Drops the "AND " or "OR  " joiner so that only brackets and the condition
                    ' remain.
                    headerString = headerString.Substring(4)
                End If
                Do While headerString.Substring(0, 1) = "("
                    openCount = CShort(openCount + 1)
                    headerString = headerString.Substring(1, headerString.Length - 1)
                Loop
                ' After the joiner and any brackets are removed, a row that still starts with AND
                ' or OR counts as an error, and later rows are skipped.
                If headerString.Substring(0, 3) = "AND" Then
                    isError = True
                ElseIf headerString.Substring(0, 2) = "OR" Then
                    isError = True
                End If
                Do While headerString.Substring(headerString.Length - 1) = ")"
                    closeCount = CShort(closeCount + 1)
                    headerString = headerString.Substring(0, headerString.Length - 1)
                Loop
            End If
        Next index

        ' A bracket mismatch is reported before an expression error, and each case shows only one
        ' message.
        If openCount <> closeCount Then
            Call MessageBox.Show("Missing brackets in filter expression.", "NTFS Change Auditor", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            IsValidFilter = False
            Exit Function
        End If

        If isError = True Then
            Call MessageBox.Show("The filter expression is invalid.", "NTFS Change Auditor", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            IsValidFilter = False
            Exit Function
        End If

        ' An empty list skips the loop and is accepted as valid.
        Return True

    End Function

End Class
End Namespace
