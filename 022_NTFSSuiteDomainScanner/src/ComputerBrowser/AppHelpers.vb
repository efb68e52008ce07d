Imports NTFSSecurityManagementSuiteCommon

Namespace ComputerBrowser
''' <summary>
''' Helpers of the domain scanner that the common library does not hold. Quotes, ISEmpty,
''' LockWindowUpdate, the SQL connection helpers and the tree key filter are mGlob's.
''' </summary>
Public Module AppHelpers

    ''' <summary>
    ''' Appends one line "MM-DD-YYYY HH:MM:SS   module-procedure&lt;tab&gt;number&lt;tab&gt;message" to
    ''' the given log file, the layout mGlob.WriteToLog uses. Nothing is written without a file name.
    ''' </summary>
    Public Sub WriteToLogFile(ByVal strLogFileName As String, ByVal lngErrorNumber As Integer, ByVal strErrorMessage As String, ByVal strModuleName As String, ByVal strProcedureName As String, Optional ByVal varAdditionalInfo As Object = Nothing)
        If String.IsNullOrEmpty(strLogFileName) Then Exit Sub
        Try
            Dim strLine As String = Format(Now, "MM-dd-yyyy HH:mm:ss") & Space(3) & strModuleName & "-" & strProcedureName & vbTab & lngErrorNumber & vbTab & strErrorMessage
            If Not IsNothing(varAdditionalInfo) AndAlso Not String.IsNullOrEmpty(CStr(varAdditionalInfo)) Then strLine &= vbTab & CStr(varAdditionalInfo)
            System.IO.File.AppendAllText(strLogFileName, strLine & vbCrLf)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Finds the node keyed strKey (tree node Name) anywhere under objContainer, a TreeView or a
    ''' TreeNode; objNode is Nothing when there is none.
    ''' </summary>
    Public Sub GetTreeNode(ByVal strKey As String, ByVal objContainer As Object, ByRef objNode As TreeNode)
        objNode = Nothing
        If objContainer Is Nothing Then Exit Sub
        Dim found() As TreeNode = CType(objContainer.Nodes, TreeNodeCollection).Find(strKey, True)
        If found.Length > 0 Then objNode = found(0)
    End Sub

    ''' <summary>
    ''' Returns False on any failure. On True the caller owns the open connection and passes it to
    ''' CloseOLEDBConnection.
    ''' </summary>
    Public Function OpenOLEDBConnection(ByRef dbConnection As System.Data.OleDb.OleDbConnection, ByVal DataSource As String) As Boolean
        OpenOLEDBConnection = False
        Try
            dbConnection = New System.Data.OleDb.OleDbConnection("Provider = Microsoft.jet.oledb.4.0; data source = " & DataSource)
            dbConnection.Open()
            OpenOLEDBConnection = True
        Catch Ex As Exception
            OpenOLEDBConnection = False
        End Try
    End Function

    Public Sub CloseOLEDBConnection(ByRef dbConnection As System.Data.OleDb.OleDbConnection)
        Try
            If dbConnection IsNot Nothing Then
                dbConnection.Close()
                dbConnection.Dispose()
                dbConnection = Nothing
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Shows a balloon with a title and icon over the control, as the profile dialogs use for
    ''' input they refuse.
    ''' </summary>
    Public Sub ShowBaloonTooltip(ByVal objToolTip As ToolTip, ByVal strText As String, ByVal objControl As Control, ByVal strTitle As String, ByVal objIcon As ToolTipIcon)
        objToolTip.IsBalloon = True
        objToolTip.ToolTipTitle = strTitle
        objToolTip.ToolTipIcon = objIcon
        objToolTip.Show(strText, objControl, objControl.Width \ 2, objControl.Height \ 2, 3000)
    End Sub

End Module
End Namespace
