' Shows a dialog for choosing accounts and account types to exclude, and builds a filter
' expression of "<>" clauses from those choices. Load fills the list with names resolved from a
' fixed set of SIDs, then parses any existing FilterString back into extra list items, checked
' items and checkbox states. OK joins one clause per checked item and per checked option with
' "AND", stores the result in FilterString and sets the three Boolean properties to match. Field
' must be set before Load and OK, because it becomes the bracketed column name in every account
' clause.
Option Strict Off
Option Explicit On

Imports NTFSSecurityManagementSuiteCommon.mGlob
Imports System.Security.Principal
Imports System.Runtime.InteropServices

Namespace NTFSSECURITYMANAGEMENTSUITE
Public Class frmFilterUsers

    ''' <summary>
    ''' ANSI import of the Win32 account lookup; the two size arguments are ByRef so the call can
    ''' update them, and the name strings must already have room when passed, as
    ''' ConvertSIDToAccountName arranges.
    ''' </summary>
    Public Declare Ansi Function LookupAccountSid Lib "advapi32.dll" Alias "LookupAccountSidA" (ByVal systemName As String, ByVal psid() As Byte, _
    ByVal accountName As String, ByRef cbAccount As Integer, ByVal domainName As String, _
    ByRef cbDomainName As Integer, ByRef use As Integer) As Boolean

    Public Property UnknownAccounts() As Boolean
        Get
            Return bUnknownAccounts
        End Get
        Set(ByVal value As Boolean)
            bUnknownAccounts = value
        End Set
    End Property
    Public Property DisabledAccounts() As Boolean
        Get
            Return bDisabledAccounts
        End Get
        Set(ByVal value As Boolean)
            bDisabledAccounts = value
        End Set
    End Property
    Public Property ExpiredAccounts() As Boolean
        Get
            Return bExpiredAccounts
        End Get
        Set(ByVal value As Boolean)
            bExpiredAccounts = value
        End Set
    End Property
    ''' <summary>
    ''' Holds clauses such as " [Field] &lt;&gt; 'name' " joined by "AND"; Load reads it back to
    ''' restore the previous selection.
    ''' </summary>
    Public Property FilterString() As String
        Get
            Return strFilterString
        End Get
        Set(ByVal value As String)
            strFilterString = value
        End Set
    End Property

    ''' <summary>
    ''' Load strips only "[User Name] &lt;&gt;" and "[User/Group Name] &lt;&gt;", so only these two
    ''' field names are removed cleanly when the filter is parsed back.
    ''' </summary>
    Public Property Field() As String
        Get
            Return strField
        End Get
        Set(ByVal value As String)
            strField = value
        End Set
    End Property

    Private strFilterString As String = String.Empty
    Private strField As String = String.Empty
    Dim bUnknownAccounts As Boolean = False
    Dim bDisabledAccounts As Boolean = False
    Dim bExpiredAccounts As Boolean = False
    ''' <summary>
    ''' Working copy of FilterString that Load cuts down to the account-name clauses and later uses
    ''' to decide which items to check.
    ''' </summary>
    Dim filterWord As String = String.Empty

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles BtnOK.Click
        ' OK needs at least one checked list item or option; with none, the dialog stays open and
        ' FilterString is left unchanged.
        If LstAccounts.CheckedItems.Count = 0 And ChkUnknownAcc.Checked = False And ChkDisabledAcc.Checked = False And ChkExpiredAcc.Checked = False Then
            MessageBox.Show("Select at least one user/group account.", "Exclude Accounts", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        Dim SelectionList As New List(Of String)
        Try
            Dim itm As ListViewItem
            For Each itm In LstAccounts.CheckedItems
                SelectionList.Add(" [" & Field & "] <> '" & itm.Text & "' ")
            Next
            If ChkUnknownAcc.Checked Then
                ' The unknown-account clause tests the Field column, while the disabled and
                ' expired clauses always test the [Account Type] column.
                SelectionList.Add(" [" & Field & "] <> 'Unknown Account' ")
                Me.UnknownAccounts = True
            Else
                Me.UnknownAccounts = False
            End If
            If ChkDisabledAcc.Checked Then
                SelectionList.Add(" [Account Type] <> 'User (Disabled)' ")
                Me.DisabledAccounts = True
            Else
                Me.DisabledAccounts = False
            End If
            If ChkExpiredAcc.Checked Then
                SelectionList.Add(" [Account Type] <> 'User (Expired)' ")
                Me.ExpiredAccounts = True
            Else
                Me.ExpiredAccounts = False
            End If

            ' Each clause carries its own leading and trailing spaces, so joining with a bare
            ' "AND" still yields separated words; items a and b with Field "User Name" give "
            ' [User Name] <> 'a' AND [User Name] <> 'b' ".
            Me.FilterString = [String].Join("AND", SelectionList)

            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception
            ' On an exception DialogResult is not set, so the dialog stays open.
            WriteToLog(Err.Number, ex.Message, "frmFilterUsers", "btnOK_Click")
        Finally
            SelectionList = Nothing
        End Try
    End Sub

    Private Sub frmFilterUsers_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' When nothing is selected at close, as after Cancel with everything unchecked, the stored
        ' filter is cleared rather than kept.
        If LstAccounts.CheckedItems.Count = 0 And ChkUnknownAcc.Checked = False And ChkDisabledAcc.Checked = False And ChkExpiredAcc.Checked = False Then
            Me.FilterString = String.Empty
        End If
    End Sub

    Private Sub frmFilterUsers_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            filterWord = Me.FilterString

            If Not String.IsNullOrWhiteSpace(filterWord) Then
                LstAccounts.Items.Clear()
                Dim lstTempview As New ListView
                ' OK appends the unknown and account-type clauses after all account clauses, so
                ' cutting at the first of them leaves only the account clauses; " [User Name] <>
                ' 'x' AND [User Name] <> 'Unknown Account' " becomes " [User Name] <> 'x' AND
                ' [User Name] <> '".
                If (filterWord.Contains("Unknown Account")) Then
                    Dim index As Integer = filterWord.IndexOf("Unknown Account")
                    filterWord = filterWord.Remove(index)
                ElseIf (filterWord.Contains("[Account Type]")) Then
                    Dim index As Integer = filterWord.IndexOf("[Account Type]")
                    filterWord = filterWord.Remove(index)
                End If
                ' Removing parentheses, "AND" and the field prefixes leaves only quoted names and
                ' whitespace; the example above becomes "  'x'   '".
                filterWord = filterWord.Replace("(", "")
                filterWord = filterWord.Replace(")", "")
                filterWord = filterWord.Replace("AND", "")
                filterWord = filterWord.Replace("[User Name] <>", "")
                filterWord = filterWord.Replace("[User/Group Name] <>", "")
                ' Splitting on apostrophes gives "  ", "x", "   " and ""; the whitespace-only
                ' pieces are dropped, so only "x" is kept.
                Dim filtered() As String = filterWord.Split("'"c)
                For Each value As String In filtered
                    If Not String.IsNullOrWhiteSpace(value.ToString()) Then
                        lstTempview.Items.Add(value)
                    End If
                Next

                ' LoadAccounts clears the list, which is why the parsed names are first held in
                ' the temporary ListView.
                LoadAccounts()

                With LstAccounts
                    Dim Item As ListViewItem, I As ListViewItem
                    For Each Item In lstTempview.Items
                        ' FindItemWithText does a case-insensitive prefix search; a parsed name
                        ' that matches no loaded item is added as a new item, so accounts added
                        ' earlier come back.
                        I = .FindItemWithText(Item.Text)
                        If Not IsNothing(I) Then
                            If Not (LstAccounts.Items.Contains(I)) Then
                                LstAccounts.Items.Add(Item)
                            End If
                        Else
                            LstAccounts.Items.Add(Item.Text)
                        End If
                    Next
                End With

                For Each itm As ListViewItem In LstAccounts.Items
                    ' Checking uses substring containment in the trimmed filter text, so an item
                    ' is also checked when its text appears inside a longer excluded name.
                    If filterWord.Contains(itm.Text) Then
                        itm.Checked = True
                    Else
                        itm.Checked = False
                    End If
                Next


                ' The options are restored from the full FilterString rather than the trimmed
                ' copy, by looking for the words anywhere in it.
                If (Me.FilterString.Contains("Disabled")) Then
                    ChkDisabledAcc.Checked = True
                Else
                    ChkDisabledAcc.Checked = False
                End If
                If (Me.FilterString.Contains("Unknown")) Then
                    ChkUnknownAcc.Checked = True
                Else
                    ChkUnknownAcc.Checked = False
                End If
                If (Me.FilterString.Contains("Expired")) Then
                    ChkExpiredAcc.Checked = True
                Else
                    ChkExpiredAcc.Checked = False
                End If
            Else
                LoadAccounts()
                For Each itm As ListViewItem In LstAccounts.Items
                    itm.Checked = False
                Next
                ChkUnknownAcc.Checked = False
                ChkDisabledAcc.Checked = False
                ChkExpiredAcc.Checked = False
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "frmFilterUsers", "frmFilterUsers_Load")
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds the list from six fixed SIDs resolved on the local machine; an account that cannot
    ''' be resolved is listed under its SID string.
    ''' </summary>
    Private Sub LoadAccounts()
        Dim localPCName As String = String.Empty
        Dim AcctName As String = String.Empty
        Try

            LstAccounts.Items.Clear()
            localPCName = System.Environment.MachineName
            Dim SIDList As New List(Of String)
            SIDList.Add("S-1-5-32-544")
            SIDList.Add("S-1-5-11")
            SIDList.Add("S-1-5-18")
            SIDList.Add("S-1-5-32-545")
            SIDList.Add("S-1-3-0")
            SIDList.Add("S-1-1-0")
            For Each SID As String In SIDList
                Dim securityIdentifier As New Security.Principal.SecurityIdentifier(SID)
                ConvertSIDToAccountName(securityIdentifier, localPCName, AcctName)
                LstAccounts.Items.Add(AcctName)
            Next

        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "frmFilterUsers", "LoadAccounts")
        Finally
            localPCName = Nothing
            AcctName = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Returns True with "DOMAIN\name", or the bare name when the domain is empty, once the lookup
    ''' succeeds. If the lookup fails it returns False and sets the SID string. If an exception
    ''' occurs it returns False and leaves strAccountName unchanged.
    ''' </summary>
    Public Shared Function ConvertSIDToAccountName(ByVal SID As Security.Principal.SecurityIdentifier, ByVal ServerName As String, ByRef strAccountName As String) As Boolean
        Dim lpName As String = ""
        Dim lpDomainName As String = ""
        ' A 101-byte buffer; a longer binary SID makes GetBinaryForm throw, and the catch turns
        ' that into False.
        Dim bytSID(100) As Byte
        Dim peUse As Long
        Try
            ConvertSIDToAccountName = False
            SID.GetBinaryForm(bytSID, 0)

            'Call first to get buffer length.
            ConvertSIDToAccountName =
                LookupAccountSid(ServerName, bytSID, lpName, Len(lpName),
                                 lpDomainName, Len(lpDomainName), peUse)

            ' The second call gets 255-character buffers and passes 255 as each size, so it can
            ' return names up to that length.
            lpName = StrDup(255, " ")
            lpDomainName = StrDup(255, " ")
            ConvertSIDToAccountName =
                LookupAccountSid(ServerName, bytSID, lpName, Len(lpName),
                                 lpDomainName, Len(lpDomainName), peUse)
            If ConvertSIDToAccountName Then
                'Extract information:
                lpDomainName = Strings.Left(lpDomainName, InStr(lpDomainName, Chr(0)) - 1)
                lpName = Strings.Left(lpName, InStr(lpName, Chr(0)) - 1)
                If (Not String.IsNullOrEmpty(lpDomainName)) Then
                    strAccountName = lpDomainName & "\" & lpName
                Else
                    strAccountName = lpName
                End If
                ConvertSIDToAccountName = True
            Else
                strAccountName = SID.Value
                ConvertSIDToAccountName = False
            End If
        Catch
            ConvertSIDToAccountName = False
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Opens the account selection dialog modally with its description label hidden, then shows the
    ''' label again after it closes.
    ''' </summary>
    Private Sub btnAdd_Click(sender As Object, e As EventArgs) Handles BtnAdd.Click
        Dim acSelection As frmAccountSelection = Nothing
        Dim dlgResult As System.Windows.Forms.DialogResult = Nothing
        acSelection = New frmAccountSelection
        acSelection.DescriptionLabel.Visible = False
        dlgResult = acSelection.ShowDialog()
        acSelection.DescriptionLabel.Visible = True

        If dlgResult = System.Windows.Forms.DialogResult.OK Then
            For Each row As DataGridViewRow In acSelection.SelectedAccountsGrid.Rows
                ' Skips blank rows and the placeholder prompt row, so only real account names are
                ' added.
                If Not String.IsNullOrEmpty(row.Cells(0).Value.Trim) And Not String.Equals(row.Cells(0).Value, "Click here to add user or group accounts", StringComparison.CurrentCultureIgnoreCase) Then
                    For Each itm As ListViewItem In LstAccounts.Items
                        If (String.Equals(row.Cells(0).Value.Trim, itm.Text.Trim, StringComparison.InvariantCultureIgnoreCase)) Then
                            MsgBox("The user/group """ + row.Cells(0).Value.Trim + """" + " already exists in the list.", MsgBoxStyle.Exclamation)
                            ' A name already in the list, compared trimmed and case-insensitively,
                            ' triggers a warning and jumps to the next row without adding it.
                            GoTo line
                        End If
                    Next

                    LstAccounts.Items.Add(row.Cells(0).Value.Trim)
                    ' New accounts start checked, so they are excluded if OK is pressed without
                    ' further changes.
                    LstAccounts.Items.Item(LstAccounts.Items.Count - 1).Checked = True
                End If
line:
            Next
        End If
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles BtnCancel.Click
        ' Cancel leaves FilterString untouched; FormClosing still runs and clears it only when
        ' nothing is selected.
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class
End Namespace
