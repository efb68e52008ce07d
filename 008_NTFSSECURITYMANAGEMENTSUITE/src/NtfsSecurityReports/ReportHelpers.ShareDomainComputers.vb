' Fills a TreeView with the computers recorded for one domain, read from the servers table of
' whichever back end ADConnectionManager reports: an Access file or SQL Server. When the table
' holds no rows for the domain, the NTFSSecSuiteSupport.ARKInfo COM object's GetComputersInDomain
' is run first, and then the table is read. With a domain node, hosts are grouped under it by the
' Server Type column, and each host gets a child placeholder for shares. Without one, they are
' added flat at the tree root. Recordsets and connections are closed at one label, which is
' reached after normal flow and after any logged error.
Imports Microsoft.Win32
Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Imports System.Security.Permissions

Imports NTFSSecurityManagementSuiteCommon

Namespace NtfsSecurityReports
Partial Friend Module ReportHelpers
#Region "PopulateComputersInDomain"
  ''' <summary>
  ''' The result is False only if an error occurs before it is set to True at the start of the
  ''' lookup step; any later error is logged and still returns True. checkState sets the host image
  ''' keys only when showCheckState or keepCheckState is set, but it always decides Checked.
  ''' </summary>
  Private Function PopulateComputersInDomain(ByRef targetTree As TreeView, ByRef domainNode As TreeNode, ByRef highlightNode As Boolean, _
                          ByRef checkState As String, Optional ByRef domainName As String = "", _
                          Optional ByRef useDomainNode As Boolean = True, _
                          Optional ByRef showCheckState As Boolean = False, _
                          Optional ByRef keepCheckState As Boolean = False) As Boolean

    ' Every runtime error jumps to ErrGoTo, which logs it and resumes at ErrHand, so the close
    ' calls run whether or not the loop finished.
    On Error GoTo ErrGoTo

    Dim rsServers As Object
    Dim dbConn As Object
    Dim arkInfo As Object
    Dim groupNode As TreeNode
    Dim hostNode As TreeNode

    ' Declared without a type, so they are Object. They stay Nothing unless the SQL Server lookup
    ' opens them, which lets the cleanup tell whether they still need closing.
    Dim sqlRs, sqlConn
    Dim found As Boolean
    Dim domain As String, query As String

    sqlRs = Nothing
    sqlConn = Nothing
    dbConn = Nothing
    rsServers = Nothing

    ' The node's text is used only when useDomainNode is True and a node is given; otherwise
    ' domainName is used, and it defaults to an empty string.
    If useDomainNode = True And domainNode IsNot Nothing Then
      domain = domainNode.Text
    Else
      domain = domainName
    End If

    found = False
    query = String.Empty
    sqlRs = Nothing
    sqlConn = Nothing

    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
      query = NTFS_MDB_COMPUTER_QUERY
    ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
      query = "Select * from [" & ADConnectionManager.GetSQLTablesName() & "MainDBtblServers]"
    End If

    PopulateComputersInDomain = True

    ' IIf evaluates both arguments, so CurrentPath and GetSQLDBName are both called whatever the
    ' back end. HasData receives the Access file path or the SQL database name.
    Dim dbPath As String = IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, _
      mGlob.CurrentPath("NTFSSAMain.lst", True), ADConnectionManager.GetSQLDBName())
    ' Single quotes in the domain are doubled to fit inside the SQL literal, so O'Hara becomes
    ' O''Hara. The COM lookup runs only when no row exists for this domain; otherwise the stored
    ' rows are reused.
    If Not HasData(query & " where [Domain Name]='" & Replace(domain, "'", "''") & "'", dbPath) Then
      arkInfo = CreateObject("NTFSSecSuiteSupport.ARKInfo")
      arkInfo.ErrorLogFileName = mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True)
      If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
        arkInfo.IsMDB = True
      ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
        arkInfo.IsMDB = False
        ' The condition 1=2 matches no rows, so this recordset carries the table's columns with no
        ' data, and it is handed to the COM object as rsSQLConnct. If it cannot be opened, the
        ' function exits at once with True and does not reach the cleanup block.
        If (Not GetSQLRecordSet(sqlConn, sqlRs, ADConnectionManager.GetSQLDBName(), _
        "Select * from [" & ADConnectionManager.GetSQLTablesName() & "MainDBtblServers] where 1=2")) Then Exit Function
        arkInfo.rsSQLConnct = sqlRs
      End If
      ' The Access file path is passed for both back ends, together with the domain and 0.
      arkInfo.GetComputersInDomain(domain, mGlob.CurrentPath("NTFSSAMain.lst", True), 0)
      If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
        ' These are closed and set to Nothing here so the cleanup block does not close them again.
        ' They are still set only if an error interrupts this step.
        CloseRecordsetEx(sqlRs)
        CloseDBConnectionEx(sqlConn)
        sqlRs = Nothing
        sqlConn = Nothing
      End If
      arkInfo = Nothing
    End If

    ' The table is read after any lookup above, so rows just stored for this domain are included.
    ' Access uses a forward-only, read-only recordset, which is enough for the single pass below.
    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
      dbConn = CreateObject("ADODB.Connection")
      rsServers = CreateObject("ADODB.Recordset")

      OpenConnection(dbConn, mGlob.CurrentPath("NTFSSAMain.lst", True))
      OpenRecordSet(rsServers, "Select * from tblServers where [Domain Name]='" & Replace(domain, "'", "''") & "'", _
        dbConn, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)
    ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
      If OpenDBConnectionEx(dbConn, ADConnectionManager.GetSQLDBName()) Then
        mGlob.OpenRecordsetEx(dbConn, rsServers, "Select * from [" & ADConnectionManager.GetSQLTablesName() & "MainDBtblServers] where [Domain Name]='" & Replace(domain, "'", "''") & "'")
      End If
    End If

    ' In grouped mode the domain node's first child must exist. It is relabeled as an error entry
    ' when there are no rows, or it is removed before hosts are added.
    If useDomainNode = True And domainNode IsNot Nothing Then
      If rsServers.EOF Then
        domainNode.FirstNode.Text = "No Servers/Workstations found"
        domainNode.ImageKey = "domainerror"
        domainNode.FirstNode.ImageKey = "computererror"
        domainNode.FirstNode.SelectedImageKey = "computererror"
      Else
        Dim serverType As String
        domainNode.Nodes(0).Remove()

        While Not rsServers.EOF
          ' Rows are routed by Server Type: DC_KEY goes to the DC group, the exact text "Server"
          ' goes to the SC group, and every other value, including an empty one, goes to the WK
          ' group. A group node is created the first time a row needs it.
          serverType = rsServers("Server Type").value.ToString

          If serverType = DC_KEY Then
            If domainNode IsNot Nothing Then
              If Not domainNode.Nodes.ContainsKey(DC_KEY) Then
                groupNode = domainNode.Nodes.Add(DC_KEY, DC_TEXT)
                groupNode.Tag = DC_KEY
              End If

              ' The key joins D, the domain node's text, a backslash and the host name; for
              ' example, domain CORP and host FS01 give DCORP\FS01. If that key is already in the
              ' group, the row is skipped, so duplicate rows produce one node.
              If Not domainNode.Nodes(DC_KEY).Nodes.ContainsKey("D" & domainNode.Text & "\" & rsServers("Host Name").value) Then
                ' The image and selected-image keys take checkState only when showCheckState or
                ' keepCheckState is set; otherwise both are unchecked1.
                If showCheckState = True Or keepCheckState = True Then
                  hostNode = domainNode.Nodes(DC_KEY).Nodes.Add("D" & domainNode.Text & "\" & rsServers("Host Name").value, _
                  rsServers("Host Name").value, checkState, checkState)
                Else
                  hostNode = domainNode.Nodes(DC_KEY).Nodes.Add("D" & domainNode.Text & "\" & rsServers("Host Name").value, _
                  rsServers("Host Name").value, "unchecked1", "unchecked1")
                End If

                ' Checked is set apart from the image: only the exact text "checked" ticks the
                ' host, whatever image was chosen.
                hostNode.Checked = (checkState = "checked")
                hostNode.Tag = "server"

                ' Each new host gets a "Searching for shares" child whose key, tag and image key
                ' are all SHARE_TAG.
                If hostNode.Nodes.ContainsKey(SHARE_TAG) = False Then
                  hostNode.Nodes.Add(SHARE_TAG, "Searching for shares").Tag = SHARE_TAG
                  hostNode.Nodes(SHARE_TAG).ImageKey = SHARE_TAG
                End If

                ' The green selected image is applied only to hosts created in this call; hosts
                ' that were skipped as duplicates keep their image.
                If highlightNode Then hostNode.SelectedImageKey = "greencomputersel"
              End If
            Else
              If showCheckState = True Or keepCheckState = True Then
                targetTree.Nodes.Add("D" & domain & "\" & rsServers("Host Name").value, rsServers("Host Name").value, checkState, checkState).Tag = "server"
              Else
                targetTree.Nodes.Add("D" & domain & "\" & rsServers("Host Name").value, rsServers("Host Name").value, "unchecked1", "unchecked1").Tag = "server"
              End If
            End If
          ElseIf serverType = "Server" Then

            ' The same steps as the DC branch, but under the SC_KEY group.
            If domainNode IsNot Nothing Then
              If Not domainNode.Nodes.ContainsKey(SC_KEY) Then
                groupNode = domainNode.Nodes.Add(SC_KEY, SC_TEXT)
                groupNode.Tag = SC_KEY
              End If

              If Not domainNode.Nodes(SC_KEY).Nodes.ContainsKey("D" & domainNode.Text & "\" & rsServers("Host Name").value) Then
                If showCheckState = True Or keepCheckState = True Then
                  hostNode = domainNode.Nodes(SC_KEY).Nodes.Add("D" & domainNode.Text & "\" & rsServers("Host Name").value, _
                  rsServers("Host Name").value, checkState, checkState)
                Else
                  hostNode = domainNode.Nodes(SC_KEY).Nodes.Add("D" & domainNode.Text & "\" & rsServers("Host Name").value, _
                  rsServers("Host Name").value, "unchecked1", "unchecked1")
                End If

                hostNode.Checked = (checkState = "checked")
                hostNode.Tag = "server"

                If hostNode.Nodes.ContainsKey(SHARE_TAG) = False Then
                  hostNode.Nodes.Add(SHARE_TAG, "Searching for shares").Tag = SHARE_TAG
                  hostNode.Nodes(SHARE_TAG).ImageKey = SHARE_TAG
                End If

                If highlightNode Then hostNode.SelectedImageKey = "greencomputersel"
              End If
            Else
              If showCheckState = True Or keepCheckState = True Then
                targetTree.Nodes.Add("D" & domain & "\" & rsServers("Host Name").value, rsServers("Host Name").value, checkState, checkState).Tag = "server"
              Else
                targetTree.Nodes.Add("D" & domain & "\" & rsServers("Host Name").value, rsServers("Host Name").value, "unchecked1", "unchecked1").Tag = "server"
              End If
            End If
          Else

            ' The same steps again, under the WK_KEY group, for every type that is not DC_KEY or
            ' "Server".
            If domainNode IsNot Nothing Then
              If Not domainNode.Nodes.ContainsKey(WK_KEY) Then
                groupNode = domainNode.Nodes.Add(WK_KEY, WK_TEXT)
                groupNode.Tag = WK_KEY
              End If

              If Not domainNode.Nodes(WK_KEY).Nodes.ContainsKey("D" & domainNode.Text & "\" & rsServers("Host Name").value) Then
                If showCheckState = True Or keepCheckState = True Then
                  hostNode = domainNode.Nodes(WK_KEY).Nodes.Add("D" & domainNode.Text & "\" & rsServers("Host Name").value, _
                  rsServers("Host Name").value, checkState, checkState)
                Else
                  hostNode = domainNode.Nodes(WK_KEY).Nodes.Add("D" & domainNode.Text & "\" & rsServers("Host Name").value, _
                  rsServers("Host Name").value, "unchecked1", "unchecked1")
                End If

                hostNode.Checked = (checkState = "checked")
                hostNode.Tag = "server"

                If hostNode.Nodes.ContainsKey(SHARE_TAG) = False Then
                  hostNode.Nodes.Add(SHARE_TAG, "Searching for shares").Tag = SHARE_TAG
                  hostNode.Nodes(SHARE_TAG).ImageKey = SHARE_TAG
                End If

                If highlightNode Then hostNode.SelectedImageKey = "greencomputersel"
              End If
            Else
              If showCheckState = True Or keepCheckState = True Then
                targetTree.Nodes.Add("D" & domain & "\" & rsServers("Host Name").value, rsServers("Host Name").value, checkState, checkState).Tag = "server"
              Else
                targetTree.Nodes.Add("D" & domain & "\" & rsServers("Host Name").value, rsServers("Host Name").value, "unchecked1", "unchecked1").Tag = "server"
              End If
            End If
          End If

          rsServers.MoveNext()
        End While
      End If
    Else
      ' Flat mode clears the whole tree first, so nodes from earlier calls are removed. An empty
      ' result becomes one root node with an empty key and the domainerror image.
      targetTree.Nodes.Clear()

      If rsServers.EOF Then
        targetTree.Nodes.Add("", "No Servers/Workstations found", "domainerror")
      Else
        Dim serverType As String

        While Not rsServers.EOF
          serverType = rsServers("Server Type").value.ToString

          ' Only DC_KEY is tested here, so "Server" rows fall into the WK group or the flat list
          ' together with workstations.
          If serverType = DC_KEY Then

            ' A domain node can still be passed while useDomainNode is False. Its hosts are then
            ' grouped under it, and the keys use the node's text rather than domainName.
            If domainNode IsNot Nothing Then
              If Not domainNode.Nodes.ContainsKey(DC_KEY) Then
                groupNode = domainNode.Nodes.Add(DC_KEY, DC_TEXT)
                groupNode.Tag = DC_KEY
              End If

              If Not domainNode.Nodes(DC_KEY).Nodes.ContainsKey("D" & domainNode.Text & "\" & rsServers("Host Name").value) Then
                If showCheckState = True Or keepCheckState = True Then
                  hostNode = domainNode.Nodes(DC_KEY).Nodes.Add("D" & domainNode.Text & "\" & rsServers("Host Name").value, _
                  rsServers("Host Name").value, checkState, checkState)
                Else
                  hostNode = domainNode.Nodes(DC_KEY).Nodes.Add("D" & domainNode.Text & "\" & rsServers("Host Name").value, _
                  rsServers("Host Name").value, "unchecked1", "unchecked1")
                End If

                hostNode.Tag = "server"
                hostNode.Checked = (checkState = "checked")

                If hostNode.Nodes.ContainsKey(SHARE_TAG) = False Then
                  hostNode.Nodes.Add(SHARE_TAG, "Searching for shares").Tag = SHARE_TAG
                  hostNode.Nodes(SHARE_TAG).ImageKey = SHARE_TAG
                End If

                If highlightNode Then hostNode.SelectedImageKey = "greencomputersel"
              End If
            Else
              ' Without a domain node, hosts go to the tree root keyed by D, domain, a backslash
              ' and the host name. No share child is added, and there is no check for an existing
              ' key.
              If showCheckState = True Or keepCheckState = True Then
                targetTree.Nodes.Add("D" & domain & "\" & rsServers("Host Name").value, rsServers("Host Name").value, checkState, checkState).Tag = "server"
              Else
                targetTree.Nodes.Add("D" & domain & "\" & rsServers("Host Name").value, rsServers("Host Name").value, "unchecked1", "unchecked1").Tag = "server"
              End If
            End If
          Else

            If domainNode IsNot Nothing Then
              If Not domainNode.Nodes.ContainsKey(WK_KEY) Then
                groupNode = domainNode.Nodes.Add(WK_KEY, WK_TEXT)
                groupNode.Tag = WK_KEY
              End If

              If Not domainNode.Nodes(WK_KEY).Nodes.ContainsKey("D" & domainNode.Text & "\" & rsServers("Host Name").value) Then
                If showCheckState = True Or keepCheckState = True Then
                  hostNode = domainNode.Nodes(WK_KEY).Nodes.Add("D" & domainNode.Text & "\" & rsServers("Host Name").value, _
                  rsServers("Host Name").value, checkState, checkState)
                Else
                  hostNode = domainNode.Nodes(WK_KEY).Nodes.Add("D" & domainNode.Text & "\" & rsServers("Host Name").value, _
                  rsServers("Host Name").value, "unchecked1", "unchecked1")
                End If

                hostNode.Tag = "server"
                hostNode.Checked = (checkState = "checked")

                If hostNode.Nodes.ContainsKey(SHARE_TAG) = False Then
                  hostNode.Nodes.Add(SHARE_TAG, "Searching for shares").Tag = SHARE_TAG
                  hostNode.Nodes(SHARE_TAG).ImageKey = SHARE_TAG
                End If

                If highlightNode Then hostNode.SelectedImageKey = "greencomputersel"
              End If
            Else
              If showCheckState = True Or keepCheckState = True Then
                targetTree.Nodes.Add("D" & domain & "\" & rsServers("Host Name").value, rsServers("Host Name").value, checkState, checkState).Tag = "server"
              Else
                targetTree.Nodes.Add("D" & domain & "\" & rsServers("Host Name").value, rsServers("Host Name").value, "unchecked1", "unchecked1").Tag = "server"
              End If
            End If
          End If

          rsServers.MoveNext()
        End While
      End If
    End If


ErrHand:
    ' Any back end other than Access takes the SQL close path.
    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
      CloseRecordset(rsServers, True)
      CloseConnection(dbConn)
    Else
      ' sqlRs and sqlConn are still set only if an error struck between opening them and closing
      ' them in the lookup step.
      If sqlRs IsNot Nothing Then CloseRecordsetEx(sqlRs)
      If sqlConn IsNot Nothing Then CloseDBConnectionEx(sqlConn)
      CloseRecordsetEx(rsServers)
      CloseDBConnectionEx(dbConn)
    End If

    Exit Function

ErrGoTo:
    ' The error is logged under fixed module and routine names. Resume ErrHand then clears the
    ' error and runs the close calls.
    mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "GetComputersInDomainexForShares")
    Resume ErrHand
  End Function
#End Region

End Module
End Namespace
