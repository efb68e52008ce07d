' Holds part of two forms. The power search wizard walks a tree of nodes depth-first: checked
' nodes whose tag starts with a marker prefix are recorded in a dictionary keyed by node text, and
' nodes tagged "UserList" load a saved profile's accounts into one of two grids. The progress
' dialog runs a collector once, by calling a method on it by name when the dialog is first
' activated or shown. While that collector runs, the dialog raises a cancel event and copies text
' boxes into labels, pumping messages on each text change.
Option Strict Off
Option Explicit On
Imports NTFSSecurityManagementSuiteCommon



Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmPowerSearchWizard
    Inherits System.Windows.Forms.Form

#Region "Variable Declaration"

    Enum UserEnumMode
        Server
        ComputerProfile
        UserGroupProfile
    End Enum

    ''' <summary>
    ''' Maps node text to a two-item list: the tag with the marker removed, then the parent node's
    ''' text. The first entry for a key is kept and later ones are ignored, and the field must
    ''' already hold a dictionary before the search method runs.
    ''' </summary>
    Private _accountsByServer As Dictionary(Of String, List(Of String))
#End Region
''' <summary>
''' Checks the node itself, then checks each checked child inline before recursing into it, so a
''' child's tag is seen twice; the ContainsKey guard keeps the second visit from adding a duplicate
''' key.
''' </summary>
Public Sub SearchSharesSubNodesUsers1(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean, Optional ByVal IsDACL As Boolean = False)
        Dim ServerName As String = String.Empty
        Dim strServerName As String = String.Empty
        Dim IsServer As Boolean = False
        Dim longRid As Integer = 0
        Dim objProfileAccounts As New Dictionary(Of String, List(Of String))
        Try

            If Not PresentNode Is Nothing And PresentNode.ImageKey = "checked1" And _
                Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                strServerName = PresentNode.Tag
            End If

            ' Only a checked node whose tag is not "server" or "scanserver" yields a name;
            ' otherwise ServerName stays empty and the account handling below is skipped.
            If PresentNode.ImageKey = "checked1" And _
                    Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                ServerName = PresentNode.Tag
            End If
            ' Removes every occurrence of the marker and trims, so a tag of "*$^&@ bob " gives
            ' "bob".
            Dim strUserName As String = ServerName.Replace("*$^&@", "").Trim
            If Not blnIsCancelled Then
                If Not String.IsNullOrEmpty(ServerName) Then
                    If ServerName.StartsWith("*$^&@") Then
                        If _accountsByServer.ContainsKey(PresentNode.Text) = False Then
                            Dim lstUsers As New List(Of String)
                            lstUsers.Add(strUserName)
                            lstUsers.Add(PresentNode.Parent.Text)
                            _accountsByServer.Add(PresentNode.Text, lstUsers)
                        End If
                    ElseIf PresentNode.Tag = "UserList" Then
                        objStatusUpdater.OnProcessStatusUpdate("Loading... user and group accounts from scan profiles")
                        NtfsSecurityReports.ReportHelpers.GetSavedUserAccounts(PresentNode.Text, objProfileAccounts)
                        If IsDACL Then
                            AddAccountsFromProfile(GridAccountList, objProfileAccounts)
                        Else
                            AddAccountsFromProfile(GridSearchResults, objProfileAccounts)
                        End If
                    End If
                End If
            End If
            If PresentNode.Nodes.Count > 0 Then
                For Each T As TreeNode In PresentNode.Nodes
                    If Not T Is Nothing Then
                        ' Both names are reset for each child so a value from the previous sibling
                        ' never carries over.
                        strServerName = String.Empty
                        strServerName = T.Tag
                        ServerName = String.Empty
                        If T.ImageKey = "checked1" And _
                            Not (T.Tag = "server" Or T.Tag = "scanserver") Then
                            ServerName = T.Tag
                            Dim strUser As String = ServerName.Replace("*$^&@", "").Trim
                            If Not blnIsCancelled Then
                                If Not String.IsNullOrEmpty(ServerName) Then
                                    If ServerName.StartsWith("*$^&@") Then
                                        If _accountsByServer.ContainsKey(T.Text) = False Then
                                            Dim lstUsers As New List(Of String)
                                            lstUsers.Add(strUser)
                                            lstUsers.Add(T.Parent.Text)
                                            _accountsByServer.Add(T.Text, lstUsers)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' Recurses into every child whatever its checked state; the cancel flag is the
                    ' value passed at the start and stays fixed for the whole walk.
                    SearchSharesSubNodesUsers1(T, blnIsCancelled, blnCollect, IsDACL)
                Next
            End If

        Catch ex As Exception
            ' Each recursive call has its own Try, so an error in one subtree is logged and its
            ' siblings are still visited.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "SearchSharesSubNodesUsers1")
        End Try
    End Sub
End Class
End Namespace
Namespace NtfsSecurityReports
Partial Friend Class ProgressDialog
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Must be assigned before the dialog is activated; if it is Nothing then, the flag stays False
    ''' and a later activation can still start the collector.
    ''' </summary>
    Public gProcessingInfo As ProgressDialogController
    Dim blnActivated As Boolean

#Region "Cancel Click Event"

    Public Delegate Sub CancelClickedHandler()

    ''' <summary>
    ''' Raised only by the cancel button; stopping the work is left to the listeners.
    ''' </summary>
    Public Event OnCancelClicked As CancelClickedHandler

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CancelCommandButton.Click
        ' The description boxes are disabled before the event is raised, so handlers already see
        ' the dialog in its cancelled state.
        OverallProcessDescription.Enabled = False
        txtCurrentProcessDescription.Enabled = False
        RaiseEvent OnCancelClicked()
    End Sub

#End Region

    Private Sub frmProgressDialog_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Activated, Me.Shown
        ' Activated fires whenever the form regains focus, and Shown once where the dialog never
        ' gets the focus (no window manager). The flag makes the collector run once per load. It is set before the call, so activations raised by DoEvents inside the
        ' collector do not start it again.
        If Not blnActivated Then
            If Not gProcessingInfo Is Nothing Then
                blnActivated = True
                ' The button is only ever disabled here, never re-enabled.
                If Not gProcessingInfo.CancelButtonEnabled Then
                    CancelCommandButton.Enabled = False
                End If
                ' Paints the dialog and pumps messages before the collector starts, because the
                ' collector runs synchronously inside this handler on the UI thread.
                Me.Refresh()
                Me.Cursor = System.Windows.Forms.Cursors.Default
                System.Windows.Forms.Application.DoEvents()

                Dim CallbackProcedure As String = gProcessingInfo.CallBackProcedureName

                ' Late-binds a parameterless method by name on the collector object; the handler
                ' does not return until that method finishes.
                CallByName(gProcessingInfo.DataCollectorObject, CallbackProcedure, CallType.Method)
            End If

        End If

    End Sub

    Private Sub frmProgressDialog_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

    End Sub

    Private Sub frmProgressDialog_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Load
        ' Clearing the flag on each load lets a reloaded dialog run its collector again.
        blnActivated = False
        OverallProcessDescription.Visible = False
        txtCurrentProcessDescription.Visible = False
        OverallProcessDescription.Enabled = True
        txtCurrentProcessDescription.Enabled = True
        Me.Text = "Importing..."
    End Sub
    Private Sub lblCurrentProcessDescription_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CurrentProcessLabel.TextChanged
        ' Pumping messages on each label change lets the dialog repaint while the collector keeps
        ' the UI thread busy.
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Private Sub lblOverallProcessDescription_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OverallProcessLabel.TextChanged
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Private Sub txtCurrentProcessDescription_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtCurrentProcessDescription.TextChanged
        ' Mirrors the hidden box into the visible description so the collector can update it by
        ' writing to the box.
        CurrentProcessingDescription.Text = txtCurrentProcessDescription.Text
    End Sub

    Private Sub txtHidden_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles HiddenTextBox.TextChanged
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Private Sub txtOverallProcessDescription_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OverallProcessDescription.TextChanged
        ' Copies the overall text into its label, which also fires that label's own handler and
        ' pumps messages again.
        OverallProcessLabel.Text = OverallProcessDescription.Text
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Private Sub txtCurrentProcessingDescription_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CurrentProcessingDescription.TextChanged
        System.Windows.Forms.Application.DoEvents()
    End Sub

End Class
End Namespace
