' Collects share and NTFS permission data for the shares listed in a report's section array, then
' records a collection status for each share. The single method in this part of the Reports class
' may first clear the report's result tables and status rows. It then reads report options and
' per-share settings through ReportOptions and queues each share into four parallel arrays. Those
' arrays go to either a late-bound COM Resources object or an NTFSAuditorDataCom.BuiltinReports
' instance, chosen by object type and report ID. For SQL Server it first opens empty recordsets
' for the Resources object; for Access it only sets the MDB flag.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Security.Principal
Imports Microsoft.Win32
Imports VB = Microsoft.VisualBasic

Imports NTFSSecurityManagementSuiteCommon
Imports System.Data.OleDb
Partial Public Class Reports

    ''' <summary>
    ''' Of the ByRef parameters only GroupName is assigned back to the caller. InteractiveIndex
    ''' above zero decides how a cancelled-collection prompt is handled, and any nonzero value
    ''' selects the interactive text boxes for BuiltinReports. Runtime errors are routed to L1.
    ''' </summary>
    Private Sub CollectSharedFolderPermissions(ByRef ReportId As String, ByRef InteractiveIndex As Integer, ByRef FromReport As Boolean, ByRef objtype As ObjectTypeEnum, Optional ByRef sectionarray As Object = Nothing, Optional ByRef GroupName As String = Nothing)

        Dim ReturnValue As Boolean
        Dim status As String
        Dim i As Short
        Dim j As Short
        Dim ReCollectPermissions As Boolean
        ' Permissions, Share, accessmask and ShareName are parallel arrays filled at the same
        ' index: ShareName holds the section entry, Share its Recollect flag, accessmask its
        ' Membership value and Permissions its CallerClsFlag.
        Dim Permissions() As Object
        Dim Share() As Object
        Dim accessmask() As Object
        Dim ShareName() As Object
        Dim objShared As Object
        Dim rsShareSecurity As Object
        Dim rsShareProp As Object
        Dim ConnectionObj As Object
        Dim BuiltinReport As NTFSAuditorDataCom.BuiltinReports
        Dim tablename As String()
        Dim result As DialogResult


        Dim CallerClsFlag As String
        Dim CollectionStartDate As Date
        Dim CollectionStartDateString As String
        Dim CollectionEndDate As Date
        Dim CollectionEndDateString As String

        Dim Recollect As Boolean
        Dim Membership As Short

        ' Errors jump to L1, which logs and resumes at L0; the early Exit Sub paths below return
        ' without passing through L0.
        On Error GoTo L1

        status = String.Empty
        CallerClsFlag = String.Empty
        Permissions = Nothing
        ConnectionObj = Nothing
        rsShareProp = Nothing
        rsShareSecurity = Nothing

        With m_objDataHandler

            .GGrid.ColumnCount = 0

            Dim DbName As String
            DbName = .DbName("Enumerator")

            ' Clearing happens only when called from a report. The outer loop only gates it, so it
            ' repeats once per non-blank entry; two entries and three tables give six table clears
            ' and six tblStatus deletes for this ReportId.
            If FromReport = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    If Not IsNothing(sectionarray) And IsArray(sectionarray) Then

                        For i = 0 To UBound(sectionarray)

                            If Trim(CStr(sectionarray(i))) <> "" Then

                                For j = 0 To UBound(Tables)
                                    Zap(Tables(j), .DbName("."), "")
                                    Zap("tblStatus", .DbName("."), "ReportName = " & Quotes(ReportId))
                                Next
                            End If
                        Next
                    End If
                Else
                    If Not IsNothing(sectionarray) And IsArray(sectionarray) Then

                        For i = 0 To UBound(sectionarray)

                            If Trim(CStr(sectionarray(i))) <> "" Then

                                For j = 0 To UBound(Tables)
                                    ' The SQL Server database is named by joining NTFS_AUDITOR and
                                    ' the machine name with a hyphen, and the status table name is
                                    ' bracketed and prefixed with the current timestamp string.
                                    ZapSQLTable(Tables(j), mGlob.NTFS_AUDITOR & "-" & My.Computer.Name, "")

                                    ZapSQLTable("[" & m_objDataHandler.Gstr_TableTimeStamp & "tblStatus]", mGlob.NTFS_AUDITOR & "-" & My.Computer.Name, "ReportName = " & Quotes(ReportId))

                                Next
                            End If
                        Next
                    End If
                End If
            End If

            j = 0
            Dim k As Short
            k = 0
            If Not IsNothing(sectionarray) And IsArray(sectionarray) Then
                ' IIf evaluates both arguments, so DbName and SingleSQLDbName are both called even
                ' though only one result is used. ReCollectPermissions is never assigned anywhere
                ' else in this method, and IncludeMembership and IncludeSID are not locals but are
                ' later handed to BuiltinReports.
                ReportOptions.GetReportSelectionOptions(IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, .DbName("."), .SingleSQLDbName(".")), ReportId, ReCollectPermissions, False, IncludeMembership, IncludeSID, False)

                For i = 0 To UBound(sectionarray)
                    If Trim(CStr(sectionarray(i))) <> "" Then
                        ' This entry's Recollect, Membership and CallerClsFlag values are what get
                        ' queued below.
                        ReportOptions.Shared_ParseDrivesInformation(sectionarray(i), IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, .DbName("."), .SingleSQLDbName(".")), ReportId, Recollect, Membership, CallerClsFlag, False)

                        ' The status key is "entry|Recollect|Membership|ReCollectPermissions",
                        ' with Booleans concatenated as True or False; UpdateStatus at the end
                        ' builds the same key, so lookups and updates refer to the same record.
                        ReportOptions.GetBuiltinReportStatus(sectionarray(i) & "|" & Recollect & "|" & Membership & "|" & ReCollectPermissions, ReportId, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, .DbName("."), .SingleSQLDbName(".")), status, m_objDataHandler.Gstr_TableTimeStamp)


                        If status = "C" Then
                            result = MessageBox.Show("The previous data collection was canceled." & vbCrLf & "Do you want to refresh data ?", mVariables.GStr_MsgCap, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                        End If
                        ' result is never reset between entries, so one answer carries over until
                        ' another "C" status prompts again. Before any prompt it is
                        ' DialogResult.None and falls to the Else branch. Answering No when
                        ' InteractiveIndex is above zero abandons the whole run, including shares
                        ' already queued. With InteractiveIndex at zero or below, a No still
                        ' queues the share. The Yes and Else branches queue identically.
                        If result = DialogResult.Yes And InteractiveIndex > 0 Then
                            k = k + 1
                            ' ReDim Preserve X(k) sets the upper bound to k, so each array keeps
                            ' one empty trailing slot. After two entries, indices 0 and 1 hold
                            ' data and index 2 is Nothing; later loops skip it because
                            ' CStr(Nothing) trims to an empty string.
                            ReDim Preserve ShareName(k)
                            ShareName(k - 1) = sectionarray(i) 'Shared folders Name
                            ReDim Preserve Share(k)
                            Share(k - 1) = Recollect    'Recollect
                            ReDim Preserve accessmask(k)
                            accessmask(k - 1) = Membership
                            ReDim Preserve Permissions(k)
                            Permissions(k - 1) = CallerClsFlag
                        ElseIf result = DialogResult.No And InteractiveIndex > 0 Then
                            Exit Sub
                        Else
                            k = k + 1
                            ReDim Preserve ShareName(k)
                            ShareName(k - 1) = sectionarray(i) 'Shared folders Name 
                            ReDim Preserve Share(k)
                            Share(k - 1) = Recollect    'Recollect
                            ReDim Preserve accessmask(k)
                            accessmask(k - 1) = Membership
                            ReDim Preserve Permissions(k)
                            Permissions(k - 1) = CallerClsFlag
                        End If
                    End If
                Next
            End If


            ' k is the number of queued shares; when it is zero no collection runs and no status
            ' is written.
            If k > 0 Then
                ' CreateObject binds by ProgID at runtime, and the property assignments and method
                ' calls on objShared are resolved late, which Option Strict Off allows.
                objShared = CreateObject("NTFSSecAuditorRPT.Resources")
                objShared.WndHandle = InteractiveIndex
                objShared.ErrorLogFileName = .GStr_Path & "PelveraNTFSSecurityManagementSuiteErrorLog.Log"
                objShared.DBFileName = .DbName(".")
                objShared.ReportID = ReportId
                objShared.ReportStatusWndHandle = PermissionsReportStatusWindowHandle
                objShared.FolderNameWndHandle = PermissionsReportFolderNameWindowHandle
                objShared.ReportCancelStatus = PermissionsReportCancelWindowHandle



                ' tablename(0) is the table behind rsShareProp and tablename(1) the one behind
                ' rsShareSecurity, and both are passed on to every collection call below.
                tablename = Compatibility.VB6.Support.CopyArray(Tables)

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    objShared.IsMDB = False
                    ' Where 1=2 matches no rows, so each recordset carries only the table's
                    ' columns. Both recordsets share ConnectionObj. If the second open fails, the
                    ' first recordset and the connection are closed before returning.
                    ReturnValue = mGlob.GetSQLRecordSet(ConnectionObj, rsShareProp, mGlob.NTFS_AUDITOR & "-" & My.Computer.Name, "Select * from " & tablename(0) & " Where 1=2")
                    If ReturnValue = False Then Exit Sub
                    ReturnValue = mGlob.GetSQLRecordSet(ConnectionObj, rsShareSecurity, mGlob.NTFS_AUDITOR & "-" & My.Computer.Name, "Select * from " & tablename(1) & " Where 1=2")
                    If ReturnValue = False Then
                        mGlob.CloseRecordsetEx(rsShareProp)
                        mGlob.CloseDBConnectionEx(ConnectionObj)
                        Exit Sub
                    End If
                    objShared.rsShareProp = rsShareProp
                    objShared.rsShareSecurity = rsShareSecurity
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    objShared.IsMDB = True
                End If


                ' The full ShareName array is passed, including its empty trailing slot.
                ReportOptions.InsertTimeStampTable(ReportId, ShareName, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, .DbName("."), .SingleSQLDbName(".")))

                If objtype = ObjectTypeEnum.ObjectTypeFolders Then
                    ' Four folder report IDs go to BuiltinReports; every other ID uses the
                    ' Resources object's GetFolderPermissions.
                    If ReportId <> "Report214" And ReportId <> "Report224" And ReportId <> "Report211" And ReportId <> "Report222" Then
                        objShared.GetFolderPermissions(ShareName, Share, accessmask, tablename(0), tablename(1), ReCollectPermissions)
                    ElseIf (ReportId = "Report214" Or ReportId = "Report224" Or ReportId = "Report211" Or ReportId = "Report222") Then
                        BuiltinReport = New NTFSAuditorDataCom.BuiltinReports

                        BuiltinReport.AppPath = mGlob.GStr_AppPath
                        BuiltinReport.ReportId = ReportId
                        BuiltinReport.ConnectionMGRObject = objConnectionMGR
                        BuiltinReport.ErrorLogFileName = .GStr_Path & "PelveraNTFSSecurityManagementSuiteErrorLog.Log"
                        BuiltinReport.MainWindowHandle = PermissionsReportFolderNameWindowHandle
                        BuiltinReport.TimeStampName = m_objDataHandler.Gstr_TableTimeStamp
                        BuiltinReport.IncludeMembership = IncludeMembership
                        BuiltinReport.IncludeSID = IncludeSID
                        BuiltinReport.ValidatorInfo = ValidatorInfo
                        ' Any nonzero InteractiveIndex counts as interactive here, whereas the
                        ' cancel-prompt handling above tests for a value above zero, so a negative
                        ' index behaves differently in the two places.
                        If InteractiveIndex <> 0 Then
                            BuiltinReport.IsInteractive = "Y"
                            BuiltinReport.PermissionReportFolderTexboxORG = PermissionReportFolderTexbox
                            BuiltinReport.PermissionReportFolderProcessingTexboxORG = PermissionReportFolderProcessingTexbox
                            BuiltinReport.PermissionReportCancel = PermissionReportCancel
                        Else
                            BuiltinReport.PermissionReportFolderProcessingTexboxORG_PowerExport = PermissionReportFolderProcessingTexbox_PowerExport
                            BuiltinReport.PermissionReportFolderTexboxORG_PowerExport = PermissionReportFolderTexbox_PowerExport
                            BuiltinReport.IsInteractive = "N"
                        End If
                        If ReportId = "Report214" Or ReportId = "Report224" Then
                            BuiltinReport.GetShareFolderPermissions(ShareName, Share, accessmask, tablename(0), tablename(1), ReCollectPermissions, Permissions)
                        ElseIf ReportId = "Report211" Or ReportId = "Report222" Then
                            ' Unlike GetShareFolderPermissions, this call takes an extra trailing
                            ' argument, passed as Nothing.
                            BuiltinReport.GetSharesPermissionsForFolders(ShareName, Share, accessmask, tablename(0), tablename(1), ReCollectPermissions, Permissions, Nothing)
                        End If

                    End If
                ElseIf objtype = ObjectTypeEnum.ObjectTypeFiles Then
                    ' The file branch mirrors the folder branch with its own four report IDs and
                    ' the file-level methods.
                    If ReportId <> "Report215" And ReportId <> "Report225" And ReportId <> "Report212" And ReportId <> "Report223" Then
                        objShared.GetFilePermissions(ShareName, Share, accessmask, tablename(0), tablename(1), ReCollectPermissions)
                    Else

                        BuiltinReport = New NTFSAuditorDataCom.BuiltinReports

                        BuiltinReport.AppPath = mGlob.GStr_AppPath
                        BuiltinReport.ReportId = ReportId
                        BuiltinReport.ConnectionMGRObject = objConnectionMGR
                        BuiltinReport.ErrorLogFileName = .GStr_Path & "PelveraNTFSSecurityManagementSuiteErrorLog.Log"
                        BuiltinReport.MainWindowHandle = PermissionsReportFolderNameWindowHandle
                        BuiltinReport.TimeStampName = m_objDataHandler.Gstr_TableTimeStamp
                        BuiltinReport.IncludeMembership = IncludeMembership
                        BuiltinReport.IncludeSID = IncludeSID
                        BuiltinReport.ValidatorInfo = ValidatorInfo
                        If InteractiveIndex <> 0 Then
                            BuiltinReport.IsInteractive = "Y"
                            BuiltinReport.PermissionReportFolderTexboxORG = PermissionReportFolderTexbox
                            BuiltinReport.PermissionReportFolderProcessingTexboxORG = PermissionReportFolderProcessingTexbox
                            BuiltinReport.PermissionReportCancel = PermissionReportCancel
                        Else
                            BuiltinReport.IsInteractive = "N"
                            BuiltinReport.PermissionReportFolderProcessingTexboxORG_PowerExport = PermissionReportFolderProcessingTexbox_PowerExport
                            BuiltinReport.PermissionReportFolderTexboxORG_PowerExport = PermissionReportFolderTexbox_PowerExport
                        End If
                        If ReportId = "Report215" Or ReportId = "Report225" Then
                            BuiltinReport.GetShareFilePermissions(ShareName, Share, accessmask, tablename(0), tablename(1), ReCollectPermissions, Permissions)
                        ElseIf ReportId = "Report212" Or ReportId = "Report223" Then
                            BuiltinReport.GetSharePermisisonsForFiles(ShareName, Share, accessmask, tablename(0), tablename(1), ReCollectPermissions, Permissions)
                        End If

                    End If
                End If
                ' With SQL Server, the recordsets and connection are closed here for every report
                ' ID except 214, 224, 215 and 225.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    If Not (ReportId = "Report214" Or ReportId = "Report224" Or ReportId = "Report215" Or ReportId = "Report225") Then
                        mGlob.CloseRecordsetEx(rsShareProp)
                        mGlob.CloseRecordsetEx(rsShareSecurity)
                        mGlob.CloseDBConnectionEx(ConnectionObj)
                    End If
                End If


                ' UBound includes the empty trailing slot, which the blank check skips.
                For i = 0 To UBound(ShareName)

                    If Trim(CStr(ShareName(i))) <> "" Then

                        ' GroupName is ByRef, so the caller gets txtReportStatus.Text back.
                        If Not txtReportStatus Is Nothing Then
                            GroupName = txtReportStatus.Text
                        End If

                        ' When txtReportStatus has text, only the first non-blank share gets a record, using
                        ' txtReportStatus.Text and the start time, and the loop stops. Otherwise every queued
                        ' share is marked "D" with the end time.
                        If Not txtReportStatus Is Nothing AndAlso txtReportStatus.Text <> "" Then
                            CollectionStartDate = Date.Now()
                            ' The format produces a day, abbreviated month, year, and a 12-hour
                            ' time with an AM or PM designator.
                            CollectionStartDateString = CollectionStartDate.ToString("dd MMM, yyyy hh:mm:ss tt")

                            ReportOptions.UpdateStatus(ShareName(i) & "|" & Share(i) & "|" & accessmask(i) & "|" & ReCollectPermissions,
                                                          ReportId,
                                                          IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, .DbName("."), .SingleSQLDbName(".")),
                                                          txtReportStatus.Text,
                                                          CurrentWindowHandle, CollectionStartDateString)
                            Exit For
                        Else
                            CollectionEndDate = Date.Now()
                            CollectionEndDateString = CollectionEndDate.ToString("dd MMM, yyyy hh:mm:ss tt")
                            ReportOptions.UpdateStatus(ShareName(i) & "|" & Share(i) & "|" & accessmask(i) & "|" & ReCollectPermissions,
                                                          ReportId,
                                                          IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, .DbName("."), .SingleSQLDbName(".")),
                                                          "D",
                                                          CurrentWindowHandle, CollectionEndDateString)


                        End If

                    End If

                Next


            End If

        End With

' L0 releases the queued arrays and is reached both after normal completion and after the error
' handler.
L0:

        ShareName = Nothing
        accessmask = Nothing
        Share = Nothing
        tablename = Nothing
        Exit Sub
L1:
        ' The log context depends on objtype, and Report213 gets its own label among folder
        ' reports; any other objtype writes no log entry. Resume L0 then clears the error and runs
        ' the cleanup.
        If objtype = ObjectTypeEnum.ObjectTypeFolders Then
            If ReportId = "Report213" Then
                mGlob.WriteToLog(Err.Number, Err.Description, "Reports", "CollectSharedFolderPermissions - Folders-GetFolderPermissions(Builtin Report)")
            Else
                mGlob.WriteToLog(Err.Number, Err.Description, "Reports", "CollectSharedFolderPermissions - Folder")
            End If

        ElseIf objtype = ObjectTypeEnum.ObjectTypeFiles Then
            mGlob.WriteToLog(Err.Number, Err.Description, "Reports", "CollectSharedFolderPermissions - File")
        End If
        Resume L0

    End Sub

End Class
