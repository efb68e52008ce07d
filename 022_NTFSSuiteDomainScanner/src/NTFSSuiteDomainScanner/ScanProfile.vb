Imports NTFSSecurityManagementSuiteCommon

Namespace NTFSSuiteDomainScanner
''' <summary>
''' The computer scan profiles kept in SavedProfiles.dat under the application path (Access back
''' end) or the SCPRCOMP tables of the SQL Server database: tblSavedProfiles holds each profile's
''' name and type, tblSavedProfileDetails its domains, computers and OS filter. A profile picked in
''' the profile manager is handed back through ApplyProfile, DialogResult and GetProfileName.
''' COM clients create it as "NTFSSecDomainScannerHelper.ScanProfileHelper".
''' </summary>
<System.Runtime.InteropServices.ProgId("NTFSSecDomainScannerHelper.ScanProfileHelper")> Public Class ScanProfile
    Private Const MODULE_NAME As String = "ScanProfile"

    Private mAppPath As String = String.Empty
    Private mErrorLogFileName As String = String.Empty
    Private mVersion As String = String.Empty
    Private mAppliedProfileName As String = String.Empty
    Private mAppliedProfileType As mVariables.ScanProfileTypeEnum
    Private mAppliedOSTypeMask As Integer

    Public Property DialogResult As mVariables.ScanProfileDialogResultEnum = mVariables.ScanProfileDialogResultEnum.spDialogResultCancel
    Public Property IsDirty As Boolean

    Public Function Initialize(ByVal strAppPath As String, ByVal strErrorLogFileName As String, ByVal strVersion As String) As Boolean
        mAppPath = strAppPath
        mErrorLogFileName = strErrorLogFileName
        mVersion = strVersion
        Return True
    End Function

    ''' <summary>
    ''' Visits the rows of tblSavedProfiles or tblSavedProfileDetails; the rows are filtered by the
    ''' caller, so no value goes into the SQL.
    ''' </summary>
    Private Function ReadTable(ByVal strTable As String, ByVal onRow As Action(Of Object), Optional ByVal blnForDelete As Boolean = False) As Boolean
        Dim strDatabase As String = If(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, System.IO.Path.Combine(mAppPath, mGlob.ENTERPRISE_PROFILE_DB_NAME), ADConnectionManager.GetSQLDBName())
        Return ComputerBrowser.AppHelpers.ReadProfileTable(strDatabase, strTable, mGlob.SCANPROF_COMPUTER, onRow, mErrorLogFileName, blnForDelete)
    End Function

    Private Shared Function SameName(ByVal objValue As Object, ByVal strName As String) As Boolean
        Return String.Equals(CStr(mGlob.Nvl(objValue, "")), strName, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>The saved profile names (not obsolete) as an array; Nothing when there are none.</summary>
    Public Function GetSavedProfiles(ByRef varProfiles As Object) As Boolean
        Dim lstNames As New List(Of String)
        Dim blnRead As Boolean = ReadTable("tblSavedProfiles", Sub(rs)
                                                                   Dim strName As String = mGlob.Nvl(rs("Profile Name").Value, "")
                                                                   If Not CBool(mGlob.Nvl(rs("Obsolete").Value, "False")) AndAlso Not lstNames.Contains(strName) Then lstNames.Add(strName)
                                                               End Sub)
        varProfiles = If(lstNames.Count = 0, Nothing, lstNames.ToArray())
        Return blnRead
    End Function

    Public Function GetProfileType(ByVal strProfileName As String, ByRef eProfileType As mVariables.ScanProfileTypeEnum) As Boolean
        Dim blnFound As Boolean
        Dim eType As mVariables.ScanProfileTypeEnum = mVariables.ScanProfileTypeEnum.spTypeUnknown
        ReadTable("tblSavedProfiles", Sub(rs)
                                          If Not blnFound AndAlso SameName(rs("Profile Name").Value, strProfileName) Then
                                              eType = CInt(mGlob.Nvl(rs("Profile Type").Value, "0"))
                                              blnFound = True
                                          End If
                                      End Sub)
        eProfileType = eType
        Return blnFound
    End Function

    ''' <summary>The OS filter of a generic profile: the OS_TYPE bits of its rows ORed together.</summary>
    Public Function GetProfileOSTypes(ByVal strProfileName As String, ByRef lngOSTypeMask As Integer) As Boolean
        Dim lngMask As Integer
        Dim blnFound As Boolean
        ReadTable("tblSavedProfileDetails", Sub(rs)
                                                If SameName(rs("Profile Name").Value, strProfileName) Then
                                                    lngMask = lngMask Or CInt(mGlob.Nvl(rs("OS Type Mask").Value, "0"))
                                                    blnFound = True
                                                End If
                                            End Sub)
        lngOSTypeMask = lngMask
        Return blnFound
    End Function

    ''' <summary>The profile's domains, each once, and their count.</summary>
    Public Function GetProfileDomainList(ByVal strProfileName As String, ByRef varDomainList As Object, ByRef varEntriesRead As Object) As Boolean
        Dim lstDomains As New List(Of String)
        Dim blnRead As Boolean = ReadTable("tblSavedProfileDetails", Sub(rs)
                                                                         Dim strDomain As String = mGlob.Nvl(rs("Domain Name").Value, "")
                                                                         If SameName(rs("Profile Name").Value, strProfileName) AndAlso strDomain <> "" AndAlso Not lstDomains.Contains(strDomain) Then lstDomains.Add(strDomain)
                                                                     End Sub)
        varDomainList = If(lstDomains.Count = 0, Nothing, lstDomains.ToArray())
        varEntriesRead = lstDomains.Count
        Return blnRead
    End Function

    ''' <summary>The profile's computers in the domain and their count.</summary>
    Public Function GetProfileComputerList(ByVal strProfileName As String, ByVal strDomainName As String, ByRef varComputerList As Object, ByRef varEntriesRead As Object) As Boolean
        Dim lstComputers As New List(Of String)
        Dim blnRead As Boolean = ReadTable("tblSavedProfileDetails", Sub(rs)
                                                                         Dim strHost As String = mGlob.Nvl(rs("Host Name").Value, "")
                                                                         If SameName(rs("Profile Name").Value, strProfileName) AndAlso SameName(rs("Domain Name").Value, strDomainName) AndAlso strHost <> "" AndAlso Not lstComputers.Contains(strHost) Then lstComputers.Add(strHost)
                                                                     End Sub)
        varComputerList = If(lstComputers.Count = 0, Nothing, lstComputers.ToArray())
        varEntriesRead = lstComputers.Count
        Return blnRead
    End Function

    ''' <summary>Removes the profile's rows from both tables.</summary>
    Public Function DeleteProfile(ByVal strProfileName As String) As Boolean
        Dim blnDeleted As Boolean
        For Each strTable As String In New String() {"tblSavedProfileDetails", "tblSavedProfiles"}
            ReadTable(strTable, Sub(rs)
                                    If SameName(rs("Profile Name").Value, strProfileName) Then
                                        rs.Delete()
                                        blnDeleted = True
                                    End If
                                End Sub, True)
        Next
        Return blnDeleted
    End Function

    ''' <summary>Keeps the profile the user picked, for GetProfileName.</summary>
    Public Sub ApplyProfile(ByVal strProfileName As String, ByVal eProfileType As mVariables.ScanProfileTypeEnum, ByVal blnIsDirty As Boolean, ByVal lngOSTypeMask As Integer)
        mAppliedProfileName = strProfileName
        mAppliedProfileType = eProfileType
        mAppliedOSTypeMask = lngOSTypeMask
        IsDirty = blnIsDirty
    End Sub

    ''' <summary>The buttons and flags the profile manager opens with.</summary>
    Public Property ProfileDialogButtons As mVariables.ScanProfileDialogStyleEnum
    Public Property Flags As Integer

    ''' <summary>
    ''' Opens the profile manager on this object. Apply keeps the picked profile (ApplyProfile) and
    ''' its name comes back in varProfileInfo.
    ''' </summary>
    Public Function ShowProfileMgrDialog(ByRef varProfileInfo As Object) As mVariables.ScanProfileDialogResultEnum
        Dim dlg As New ComputerBrowser.ProfileManagerForm
        DialogResult = mVariables.ScanProfileDialogResultEnum.spDialogResultCancel
        dlg.ProfileObject = Me
        dlg.DialogStyle = ProfileDialogButtons
        dlg.Flags = Flags
        dlg.AppPath = mAppPath
        dlg.ErrorLogFileName = mErrorLogFileName
        dlg.ShowDialog()
        If DialogResult = mVariables.ScanProfileDialogResultEnum.spDialogResultApply Then varProfileInfo = mAppliedProfileName
        Return DialogResult
    End Function

    Public Function GetProfileName(ByRef strProfileName As String) As Boolean
        strProfileName = mAppliedProfileName
        Return Not String.IsNullOrEmpty(mAppliedProfileName)
    End Function

    ''' <summary>
    ''' Every domain of the network (mGlob.GetDomainList fills tblDomains of NTFSSAMain.lst, or the
    ''' SQL Server domain table), as an array with its count.
    ''' </summary>
    Public Function RetrieveAllDomain(ByRef varDomainList As Object, ByRef varEntriesRead As Object) As Boolean
        Dim lstDomains As New List(Of String)
        Dim strDatabase As String = If(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, mGlob.CurrentPath("NTFSSAMain.lst", True), ADConnectionManager.GetSQLDBName())
        mGlob.GetDomainList(strDatabase, False)
        Dim blnRead As Boolean = ComputerBrowser.AppHelpers.ReadProfileTable(strDatabase, "tblDomains", "MainDB",
                                                                              Sub(rs)
                                                                                  Dim strDomain As String = mGlob.Nvl(rs("Domain Name").Value, "")
                                                                                  If strDomain <> "" AndAlso Not lstDomains.Contains(strDomain) Then lstDomains.Add(strDomain)
                                                                              End Sub, mErrorLogFileName)
        varDomainList = If(lstDomains.Count = 0, Nothing, lstDomains.ToArray())
        varEntriesRead = lstDomains.Count
        Return blnRead
    End Function

    ''' <summary>
    ''' Writes a profile of selected computers ("DOMAIN\COMPUTER" each) in place of any saved
    ''' profile of the same name.
    ''' </summary>
    Public Function SaveProfile(ByVal strProfileName As String, ByVal lstComputers As List(Of String)) As Boolean
        DeleteProfile(strProfileName)
        Dim blnSaved As Boolean
        Dim eType As Integer = mVariables.ScanProfileTypeEnum.spTypeSelectedComputerList
        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        Dim blnMDB As Boolean = (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess)
        Dim strPrefix As String = If(blnMDB, String.Empty, ADConnectionManager.GetSQLTablesName() & mGlob.SCANPROF_COMPUTER)
        Try
            If blnMDB Then
                If Not mGlob.OpenConnection(objConnection, System.IO.Path.Combine(mAppPath, mGlob.ENTERPRISE_PROFILE_DB_NAME)) Then Return False
                mGlob.OpenRecordSet(objRecordset, "SELECT * FROM [tblSavedProfiles] WHERE 1=2", objConnection, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockOptimistic, mGlob.CursorLocationEnum.adUseClient)
            Else
                If Not mGlob.OpenDBConnectionEx(objConnection, ADConnectionManager.GetSQLDBName()) Then Return False
                mGlob.OpenRecordsetEx(objConnection, objRecordset, "SELECT * FROM [" & strPrefix & "tblSavedProfiles] WHERE 1=2")
            End If
            objRecordset.AddNew()
            objRecordset("Profile Name").Value = strProfileName
            objRecordset("Profile Type").Value = eType
            objRecordset("Version").Value = mVersion
            objRecordset("Obsolete").Value = False
            objRecordset.Update()
            objRecordset.Close()
            objRecordset = Nothing
            If blnMDB Then
                mGlob.OpenRecordSet(objRecordset, "SELECT * FROM [tblSavedProfileDetails] WHERE 1=2", objConnection, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockOptimistic, mGlob.CursorLocationEnum.adUseClient)
            Else
                mGlob.OpenRecordsetEx(objConnection, objRecordset, "SELECT * FROM [" & strPrefix & "tblSavedProfileDetails] WHERE 1=2")
            End If
            For Each strComputer As String In lstComputers
                Dim intSlash As Integer = strComputer.IndexOf("\"c)
                objRecordset.AddNew()
                objRecordset("Profile Name").Value = strProfileName
                objRecordset("Profile Type").Value = eType
                objRecordset("OS Type Mask").Value = ComputerBrowser.ScanConstants.OS_TYPE_ALL
                objRecordset("Domain Name").Value = If(intSlash < 0, String.Empty, strComputer.Substring(0, intSlash))
                objRecordset("Host Name").Value = strComputer.Substring(intSlash + 1)
                objRecordset.Update()
            Next
            blnSaved = True
        Catch ex As Exception
            ComputerBrowser.AppHelpers.WriteToLogFile(mErrorLogFileName, Err.Number, ex.Message, MODULE_NAME, "SaveProfile")
        Finally
            ComputerBrowser.AppHelpers.CloseProfileTable(objRecordset, objConnection)
        End Try
        Return blnSaved
    End Function

End Class
End Namespace
