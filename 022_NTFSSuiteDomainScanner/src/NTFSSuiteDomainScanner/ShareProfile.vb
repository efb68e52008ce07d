Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.mGlob

Namespace NTFSSuiteDomainScanner
''' <summary>
''' Reads the share scan profiles that frmShareProfile saves: tblShareSavedProfileDetails in
''' SavedShareProfile.dat under AppPath (Access back end) or the prefixed SCPRSHARE table in the
''' SQL Server database.
''' </summary>
Public Class ShareProfile
    Private Const MODULE_NAME As String = "ShareProfile"

    Public Property AppPath() As String = String.Empty
    Public Property ErrorLogFileName() As String = String.Empty

    Private Function ProfileTableName() As String
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            Return "[tblShareSavedProfileDetails]"
        End If
        Return "[" & ADConnectionManager.GetSQLTablesName() & "SCPRSHAREtblShareSavedProfileDetails]"
    End Function

    ''' <summary>
    ''' Visits every saved row (profile name, share path, domain name); the rows are filtered here,
    ''' so no profile name goes into the SQL.
    ''' </summary>
    Private Function ReadProfileRows(ByVal onRow As Action(Of String, String, String)) As Boolean
        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        Dim blnOpen As Boolean
        Dim strQuery As String = "SELECT [Profile Name], [Share Path], [Domain Name] FROM " & ProfileTableName()
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                blnOpen = OpenConnection(objConnection, System.IO.Path.Combine(AppPath, ScanShareProfile & ".dat"))
                If blnOpen Then blnOpen = OpenRecordSet(objRecordset, strQuery, objConnection, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly, CursorLocationEnum.adUseClient)
            Else
                blnOpen = OpenDBConnectionEx(objConnection, ADConnectionManager.GetSQLDBName())
                If blnOpen Then blnOpen = OpenRecordsetEx(objConnection, objRecordset, strQuery)
            End If
            If blnOpen Then
                Do While Not objRecordset.EOF
                    onRow(Nvl(objRecordset("Profile Name").Value, ""), Nvl(objRecordset("Share Path").Value, ""), Nvl(objRecordset("Domain Name").Value, ""))
                    objRecordset.MoveNext()
                Loop
            End If
        Catch ex As Exception
            blnOpen = False
            ComputerBrowser.AppHelpers.WriteToLogFile(ErrorLogFileName, Err.Number, ex.Message, MODULE_NAME, "ReadProfileRows")
        Finally
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseRecordset(objRecordset)
                CloseConnection(objConnection)
            Else
                CloseRecordsetEx(objRecordset)
                CloseDBConnectionEx(objConnection)
            End If
        End Try
        Return blnOpen
    End Function

    ''' <summary>
    ''' Adds each saved profile name once, in stored order.
    ''' </summary>
    Public Function GetSavedShareProfile(ByRef lstProfiles As List(Of String)) As Boolean
        If lstProfiles Is Nothing Then lstProfiles = New List(Of String)
        Dim names As List(Of String) = lstProfiles
        Return ReadProfileRows(Sub(profileName, sharePath, domainName)
                                   If Not names.Contains(profileName) Then names.Add(profileName)
                               End Sub)
    End Function

    ''' <summary>
    ''' Appends the profile's share paths with their domains; True when at least one was found.
    ''' </summary>
    Public Function GetProfileDetails(ByVal strProfileName As String, ByRef lstShares As List(Of ShareDomainWrapper)) As Boolean
        If lstShares Is Nothing Then lstShares = New List(Of ShareDomainWrapper)
        Dim shares As List(Of ShareDomainWrapper) = lstShares
        Dim intFound As Integer = 0
        ReadProfileRows(Sub(profileName, sharePath, domainName)
                            If String.Equals(profileName, strProfileName, StringComparison.OrdinalIgnoreCase) Then
                                shares.Add(New ShareDomainWrapper With {.SharePath = sharePath, .DomainName = domainName})
                                intFound += 1
                            End If
                        End Sub)
        Return intFound > 0
    End Function

    ''' <summary>
    ''' Opens the share scan-profile editor for a new profile, set up as the program's other
    ''' openers of frmShareProfile set it up.
    ''' </summary>
    Public Sub InvokeShareProfileManager()
        Dim objInfo As New ShareProfileInfo
        objInfo.AppPath = AppPath
        objInfo.ErrorLogFile = ErrorLogFileName
        objInfo.OperationMode = ShareProfileInfo.Modes.Create
        objInfo.MDBDatabasePath = System.IO.Path.Combine(AppPath, ScanShareProfile & ".dat")
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            objInfo.DatabasePath = objInfo.MDBDatabasePath
        Else
            objInfo.DatabasePath = ADConnectionManager.GetSQLDBName()
        End If
        Using frm As New frmShareProfile(objInfo)
            frm.ShowDialog()
        End Using
    End Sub

End Class
End Namespace
