Imports System.ComponentModel
Imports NTFSSecurityManagementSuiteCommon

Namespace NTFSSECURITYMANAGEMENTSUITE
''' <summary>
''' this class is used to Highlight data in the reports(Effective Permission Report) based on selected condition.
''' </summary>
Public Class HighlightData

    Private Const gCLASS_NAME As String = "HighlightData"
    ''' <summary>
    ''' Gets or sets the permissions selected for highlighting.
    ''' </summary>
    Public Property PermissionItemselected As String = String.Empty ' hold the value of permission selected in the checklbox

    Public Property AccountCategoryselected As String = String.Empty ' hold the value of Account category selected in the checklbox
    ''' <summary>
    ''' Used both to join and to split the selections, so item texts must not contain it. Example:
    ''' Full Control and Delete checked gives "Full Control#@@#Delete".
    ''' </summary>
    Const ITEM_SEPARATOR As String = "#@@#"
    ''' <summary>
    ''' Initializes a new instance of the System.Object class.
    ''' </summary>
    Public Sub New()

        InitializeComponent()

    End Sub
    ''' <summary>
    ''' Permissions come from the caller, account categories from ReportHelpers.SelectedCategory;
    ''' both are ticked again on Load.
    ''' </summary>
    Public Sub New(ByVal SelectedItems As String)
        InitializeComponent()
        Me.PermissionItemselected = SelectedItems
        Me.AccountCategoryselected = NtfsSecurityReports.ReportHelpers.SelectedCategory
    End Sub

    ''' <summary>
    ''' Handles the Click event of the OK button.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        Try

            ' Check if user selected any item on basis of which highlight need to be applied
            If (Me.AccountsList.CheckedItems.Count > 0 Or Me.PermissionsList.CheckedItems.Count > 0) Then

                'Prepare the selected item to pass to the grid and apply the same on the grid
                Me.PermissionItemselected = preparePermissionsItems()
                ' Both strings are replaced, so a list with nothing checked becomes an empty
                ' string even if it held items before.
                Me.AccountCategoryselected = prepareAccountcategoryselected()
                ' Callers of ShowDialog get OK only here; the Cancel button and closing the window
                ' give Cancel.
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
                Me.Close()
            Else
                ''Display message box in case no option selected to highlight data
                MessageBox.Show("Select an item to proceed", "PelveraNTFSSecurityManagementSuite", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ExcOK_Click As Exception
            WriteToLog(Err.Number, Err.Description, gCLASS_NAME, "cmdok_click")
        End Try
    End Sub
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        Try
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, gCLASS_NAME, "cmdCancel_click")
        End Try
    End Sub
    Private Sub SelectedData_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

    End Sub

    Private Sub HighlightData_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' Load runs after the constructor, so the properties set there are already available
            ' for restoring the ticks.
            CheckSelectedPermissions()
            CheckSelectedAccountCategory()
        Catch cancelClick As Exception
            ' Failures here are logged under the name cmdCancel_click.
            WriteToLog(Err.Number, Err.Description, gCLASS_NAME, "cmdCancel_click")
        End Try
    End Sub
    ''' <summary>
    ''' Check the permissions which is already selected
    ''' </summary>
    Public Sub CheckSelectedPermissions()
        Dim lstOfPermissions As New List(Of String)
        Try
            If Not String.IsNullOrEmpty(Me.PermissionItemselected) Then
                ' Empty pieces are dropped: "Modify#@@##@@#Delete" yields two names. Matching
                ' below is exact and case-sensitive; names with no list item are ignored.
                lstOfPermissions = Me.PermissionItemselected.Split(New String() {ITEM_SEPARATOR}, StringSplitOptions.RemoveEmptyEntries).ToList
                If lstOfPermissions IsNot Nothing Then
                    For index = 0 To Me.PermissionsList.Items.Count - 1
                        If lstOfPermissions.Contains(CStr(Me.PermissionsList.Items.Item(index))) Then
                            ' Items are only ever checked here, never cleared.
                            Me.PermissionsList.SetItemChecked(index, True)
                        End If
                    Next index
                End If
            End If
        Catch CheckSelectedPermissions As Exception
            WriteToLog(Err.Number, Err.Description, gCLASS_NAME, "CheckSelectedPermissions")

        End Try
    End Sub

    ''' <summary>
    ''' Check the account  which is already selected
    ''' </summary>
    Public Sub CheckSelectedAccountCategory()
        Dim lstOfPermissions As New List(Of String)
        Try
            If Not String.IsNullOrEmpty(Me.AccountCategoryselected) Then
                lstOfPermissions = Me.AccountCategoryselected.Split(New String() {ITEM_SEPARATOR}, StringSplitOptions.RemoveEmptyEntries).ToList
                If lstOfPermissions IsNot Nothing Then
                    For index = 0 To Me.AccountsList.Items.Count - 1
                        If lstOfPermissions.Contains(CStr(Me.AccountsList.Items.Item(index))) Then
                            Me.AccountsList.SetItemChecked(index, True)
                        End If
                    Next index
                End If
            End If
        Catch CheckSelectedPermissions As Exception
            ' Logged under CheckSelectedPermissions, the same name as the permissions restore.
            WriteToLog(Err.Number, Err.Description, gCLASS_NAME, "CheckSelectedPermissions")

        End Try
    End Sub
    ''' <summary>
    ''' Prepare the string of permissions selected
    ''' </summary>
    Public Function preparePermissionsItems() As String
        Dim listOfPermissions As New List(Of String)
        Try
            If (Me.PermissionsList.CheckedItems.Count > 0) Then
                For Each itm In Me.PermissionsList.CheckedItems
                    ' The item text is stored, matching the CStr comparison used when restoring.
                    listOfPermissions.Add(itm.ToString)
                Next
            End If

        Catch PrepareItems As Exception
            WriteToLog(Err.Number, Err.Description, gCLASS_NAME, "preparePermissionsItems")
        End Try
        ' Nothing checked gives an empty string; if reading items fails, the names gathered so far
        ' are still joined.
        Return String.Join(ITEM_SEPARATOR, listOfPermissions)

    End Function
    Public Function prepareAccountcategoryselected() As String
        Dim listOfCategoryAccount As New List(Of String)
        Try
            If (Me.AccountsList.CheckedItems.Count > 0) Then
                For Each itm In Me.AccountsList.CheckedItems
                    listOfCategoryAccount.Add(itm.ToString)
                Next
            End If

        Catch PrepareItems As Exception
            WriteToLog(Err.Number, Err.Description, gCLASS_NAME, "preparePermissionsItems")
        End Try
        Return String.Join(ITEM_SEPARATOR, listOfCategoryAccount)

    End Function
End Class
End Namespace
