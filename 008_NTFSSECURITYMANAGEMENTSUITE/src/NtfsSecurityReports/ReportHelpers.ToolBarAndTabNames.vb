' Helpers for report windows: they map report IDs to a files or folders object type, bind toolbar
' images, enable or disable a form's report buttons, translate tab names between internal and
' display forms, prompt for a UNC path list file, supply month and weekday names, and load or
' manage scan profiles. The toolbar routines reach their buttons late-bound through the toolbar's
' parent form, so that form must expose members named RefreshEx, export, preview and so on. Each
' profile routine creates a fresh NTFSSuiteDomainScanner.ScanProfile, initializes it with the
' current path, an error log path and "2.1", and uses it only if Initialize returns True.
' LoadSavedProfiles builds on GetSavedProfiles, and most routines write errors to the log instead
' of raising them.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Namespace NtfsSecurityReports
Partial Module ReportHelpers

    ''' <summary>
    ''' Four report IDs map to files, and five IDs plus REPORT_ID map to folders; anything else maps
    ''' to unknown, e.g. "Report213" gives folders and "Report999" gives unknown. When ISEmpty
    ''' reports the trimmed ID empty, the Select is skipped and the result stays unknown.
    ''' </summary>
    Public Function GetPermReportObjectTypeForID(strReportID) As NTFSSecurityManagementSuiteCommon.mVariables.ObjectTypeEnum
        Dim intObjectType As NTFSSecurityManagementSuiteCommon.mVariables.ObjectTypeEnum
        intObjectType = NTFSSecurityManagementSuiteCommon.mVariables.ObjectTypeEnum.ObjectTypeUnknown
        If ISEmpty(Trim(strReportID)) = False Then
            Select Case strReportID
                Case "Report212", "Report223", "Report215", "Report225"
                    intObjectType = NTFSSecurityManagementSuiteCommon.mVariables.ObjectTypeEnum.ObjectTypeFiles
                Case "Report211", "Report222", "Report213", "Report214", "Report224", REPORT_ID
                    intObjectType = NTFSSecurityManagementSuiteCommon.mVariables.ObjectTypeEnum.ObjectTypeFolders
                Case Else
                    intObjectType = NTFSSecurityManagementSuiteCommon.mVariables.ObjectTypeEnum.ObjectTypeUnknown
            End Select
        End If
        GetPermReportObjectTypeForID = intObjectType

    End Function

    ''' <summary>
    ''' Attaches the image list, then gives every item whose Tag is not "" that Tag as its ImageKey,
    ''' so tags must hold keys that exist in the list. With On Error Resume Next, a failing step is
    ''' skipped silently and the loop carries on.
    ''' </summary>
    Public Sub SetToolBarButtonsImage(ByRef objToolBar As ToolStrip, ByRef objImageList As Object)

        On Error Resume Next
        objToolBar.ImageList() = objImageList
        Dim iBtn As Short
        Dim tbi As ToolStripItemCollection = objToolBar.Items

        For iBtn = 0 To tbi.Count - 1
            If tbi.Item(iBtn).Tag <> "" Then
                tbi.Item(iBtn).ImageKey = tbi.Item(iBtn).Tag
            End If
        Next
        tbi = Nothing

    End Sub

    ''' <summary>
    ''' When blnDisableButtons is True, all ten controls are disabled regardless of the grid.
    ''' Otherwise refresh, customize and filter need at least one grid column, and export, preview,
    ''' print, email and the find controls need at least one row. For example, 5 columns and 0 rows
    ''' enable only refresh, customize and filter.
    ''' </summary>
    Public Sub InvalidateReportToolBar(ByVal strResourceName As String, ByRef objToolBar As ToolStrip, ByRef blnDisableButtons As Boolean, ByRef objReportGrid As Object)

        On Error GoTo L0
        Dim blnDataAvailable As Boolean
        If objReportGrid.RowCount >= 1 Then
            blnDataAvailable = True
        Else
            blnDataAvailable = False
        End If

        If blnDisableButtons = True Then
            ' Each control is resolved late-bound on the owning form, so a form lacking any of
            ' these names raises an error, and the assignments after it are skipped.
            CObj(objToolBar.FindForm).RefreshEx.Enabled = False
            CObj(objToolBar.FindForm).export.Enabled = False
            CObj(objToolBar.FindForm).preview.Enabled = False
            CObj(objToolBar.FindForm).print.Enabled = False
            CObj(objToolBar.FindForm).customize.Enabled = False
            CObj(objToolBar.FindForm).filter.Enabled = False
            CObj(objToolBar.FindForm).email.Enabled = False
            CObj(objToolBar.FindForm).lblfind.Enabled = False
            CObj(objToolBar.FindForm).txtfind.Enabled = False
            CObj(objToolBar.FindForm).find.Enabled = False
        Else
            CObj(objToolBar.FindForm).RefreshEx.Enabled = objReportGrid.ColumnCount > 0
            CObj(objToolBar.FindForm).export.Enabled = blnDataAvailable
            CObj(objToolBar.FindForm).preview.Enabled = blnDataAvailable
            CObj(objToolBar.FindForm).print.Enabled = blnDataAvailable
            CObj(objToolBar.FindForm).customize.Enabled = objReportGrid.ColumnCount > 0
            CObj(objToolBar.FindForm).filter.Enabled = objReportGrid.ColumnCount > 0
            CObj(objToolBar.FindForm).email.Enabled = blnDataAvailable
            CObj(objToolBar.FindForm).lblfind.Enabled = blnDataAvailable
            CObj(objToolBar.FindForm).txtfind.Enabled = blnDataAvailable
            CObj(objToolBar.FindForm).find.Enabled = blnDataAvailable
        End If
        Exit Sub

L0:
        ' The log entry names "mGlob" as its source.
        NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "InvalidateReportToolBar")
    End Sub

    ''' <summary>
    ''' The flag enables the seven buttons when True and disables them when False. The find label,
    ''' box and button are not touched.
    ''' </summary>
    Public Sub DisableToolBarIcons(ByVal strResourceName As String, ByRef objToolBar As ToolStrip, ByVal blnDataAvailable As Boolean)

        On Error GoTo L0
        CObj(objToolBar.FindForm).RefreshEx.Enabled = blnDataAvailable
        CObj(objToolBar.FindForm).export.Enabled = blnDataAvailable
        CObj(objToolBar.FindForm).preview.Enabled = blnDataAvailable
        CObj(objToolBar.FindForm).print.Enabled = blnDataAvailable
        CObj(objToolBar.FindForm).customize.Enabled = blnDataAvailable
        CObj(objToolBar.FindForm).filter.Enabled = blnDataAvailable
        CObj(objToolBar.FindForm).email.Enabled = blnDataAvailable

        ' Favorites is enabled whenever the toolbar has an item keyed "favorites", whatever the
        ' flag is.
        If objToolBar.Items.ContainsKey("favorites") Then CObj(objToolBar.FindForm).favorites.Enabled = True
        Exit Sub
L0:
        NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "DisableToolBarIcons")
    End Sub

    ''' <summary>
    ''' Splits at the first hyphen into a type and a resource ID and rewrites known types, e.g.
    ''' "Users-Server1" becomes "Users and Groups-Server1". Text with no hyphen, or with an unknown
    ''' type, comes back unchanged.
    ''' </summary>
    Public Function GetDisplayTabNameFromInternalTabName(ByVal strTabName As String) As String

        On Error GoTo L1
        GetDisplayTabNameFromInternalTabName = strTabName
        If ISEmpty(Trim(strTabName)) = False Then
            Dim intPosition As Short
            intPosition = InStr(strTabName, "-")
            If intPosition <> 0 Then
                Dim strTabType As String
                Dim strResourceID As String

                ' A hyphen as the first character gives an empty type, which falls to Case Else.
                ' Later hyphens stay in the ID, so "Registrys-a-b" becomes "Registry-a-b".
                strTabType = Mid(strTabName, 1, intPosition - 1)
                strResourceID = Mid(strTabName, intPosition + 1)
                Select Case strTabType
                    Case "SystemInfos"
                        GetDisplayTabNameFromInternalTabName = "System Info-" & strResourceID
                    Case "Registrys"
                        GetDisplayTabNameFromInternalTabName = "Registry-" & strResourceID
                    Case "Users"
                        GetDisplayTabNameFromInternalTabName = "Users and Groups-" & strResourceID
                    Case "Resources"
                        GetDisplayTabNameFromInternalTabName = "Shares, Folders and Files-" & strResourceID
                    Case Else
                        GetDisplayTabNameFromInternalTabName = strTabName
                End Select
            End If
        End If

' Normal completion and the error path both leave through here.
L0:
        Exit Function
L1:
        NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "GetDisplayTabNameFromInternalTabName")
        ' On error the input is returned unchanged, so callers always get a usable name.
        GetDisplayTabNameFromInternalTabName = strTabName
        Resume L0
    End Function

    ''' <summary>
    ''' Reverses only the "System Info" and "Registry" mappings. "Users and Groups-X" and "Shares,
    ''' Folders and Files-X" come back unchanged, so a round trip through both functions restores
    ''' only those two types.
    ''' </summary>
    Public Function GetInternalTabNameFromDisplayTabName(ByVal strTabName As String) As String

        On Error GoTo L1
        GetInternalTabNameFromDisplayTabName = strTabName
        If ISEmpty(Trim(strTabName)) = False Then
            Dim intPosition As Short
            intPosition = InStr(strTabName, "-")
            If intPosition <> 0 Then
                Dim strTabType As String
                Dim strResourceID As String

                ' Splitting is at the first hyphen, which matches how the display function builds
                ' these names.
                strTabType = Mid(strTabName, 1, intPosition - 1)
                strResourceID = Mid(strTabName, intPosition + 1)

                Select Case strTabType
                    Case "System Info"
                        GetInternalTabNameFromDisplayTabName = "SystemInfos-" & strResourceID
                    Case "Registry"
                        GetInternalTabNameFromDisplayTabName = "Registrys-" & strResourceID
                    Case Else
                        GetInternalTabNameFromDisplayTabName = strTabName
                End Select
            End If
        End If

L0:
        Exit Function
L1:
        NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "GetInternalTabNameFromDisplayTabName")
        GetInternalTabNameFromDisplayTabName = strTabName
        Resume L0
    End Function

    ''' <summary>
    ''' With a dialog object, FileName is cleared before ShowOpen, so the trimmed value left in
    ''' FileName after the dialog closes is what is returned. When Nothing is passed, the result is
    ''' an empty string.
    ''' </summary>
    Public Function GetFolderUNCPathListFileName(ByRef dlgCommon As Object) As String

        Dim strFileName As String = ""
        If (dlgCommon Is Nothing) = False Then
            dlgCommon.FileName = vbNullString
            dlgCommon.DialogTitle = "Select text file to import UNC paths to Folders"
            dlgCommon.Filter = "Text Documents (*.txt)|*.txt"
            dlgCommon.ShowOpen()
            strFileName = Trim(dlgCommon.FileName)
        End If
        GetFolderUNCPathListFileName = strFileName
    End Function

    ''' <summary>
    ''' Index 0 is January and 11 is December; the caller receives a copy of the array typed as
    ''' Object.
    ''' </summary>
    Public Function GetMonthNames() As Object
        Dim strMonths(11) As String

        strMonths(0) = "January"
        strMonths(1) = "February"
        strMonths(2) = "March"
        strMonths(3) = "April"
        strMonths(4) = "May"
        strMonths(5) = "June"
        strMonths(6) = "July"
        strMonths(7) = "August"
        strMonths(8) = "September"
        strMonths(9) = "October"
        strMonths(10) = "November"
        strMonths(11) = "December"
        GetMonthNames = VB6.CopyArray(strMonths)
    End Function

    ''' <summary>
    ''' Index 0 is Monday and 6 is Sunday, which differs from .NET DayOfWeek, where Sunday is 0.
    ''' </summary>
    Public Function GetWeekDayNames() As Object
        Dim strWeekDays(6) As String

        strWeekDays(0) = "Monday"
        strWeekDays(1) = "Tuesday"
        strWeekDays(2) = "Wednesday"
        strWeekDays(3) = "Thursday"
        strWeekDays(4) = "Friday"
        strWeekDays(5) = "Saturday"
        strWeekDays(6) = "Sunday"
        GetWeekDayNames = VB6.CopyArray(strWeekDays)
    End Function


    ''' <summary>
    ''' varProfiles is filled by ScanProfile.GetSavedProfiles. If Initialize returns False, the
    ''' function returns its default False and leaves varProfiles untouched.
    ''' </summary>
    Public Function GetSavedProfiles(ByRef varProfiles) As Boolean

        On Error GoTo L1
        Dim objDS As NTFSSuiteDomainScanner.ScanProfile
        objDS = New NTFSSuiteDomainScanner.ScanProfile
        With (objDS)
            If .Initialize(NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath, NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"), "2.1") = True Then
                GetSavedProfiles = objDS.GetSavedProfiles(varProfiles)
            End If
        End With
L0:
        Exit Function
L1:
        NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetSavedProfiles")
        GetSavedProfiles = False
        Resume L0

    End Function

    ''' <summary>
    ''' The combo always starts with a placeholder whose item data is -1, and each loaded profile
    ''' gets item data 0, so -1 marks "no profile chosen". Selection of index 0 and the cursor reset
    ''' are under L0, so they also run after a logged error.
    ''' </summary>
    Public Sub LoadSavedProfiles(ByRef objComboBox As ComboBox)
        On Error GoTo L1

        Dim i As Short
        Dim intIndex As Integer
        Dim vIndex As Object
        vIndex = Nothing
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        objComboBox.Items.Clear()
        objComboBox.Items.Add(New VB6.ListBoxItem("--Select a Profile--", -1))

        If GetSavedProfiles(vIndex) = True Then
            ' vIndex must be an array here, because UBound on anything else raises an error that
            ' goes to the handler.
            For i = 0 To UBound(vIndex)
                intIndex = objComboBox.Items.Add(vIndex(i))
                VB6.SetItemData(objComboBox, intIndex, 0)
            Next
        End If
L0:
        If objComboBox.Items.Count > 0 Then
            objComboBox.SelectedIndex = 0
        End If
        If IsNothing(vIndex) = False Then
            vIndex = Nothing
        End If
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Exit Sub
L1:
        NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "LoadSavedProfiles")
        Resume L0
    End Sub

    ''' <summary>
    ''' The result starts as cancel and stays cancel if Initialize returns False or any step raises.
    ''' spFlags, default 1, is passed to the profile object's Flags.
    ''' </summary>
    Public Function ShowProfileManagerDialog(ByVal dialogButtons As NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileDialogStyleEnum, ByRef varProfileInfo As Object, Optional ByVal spFlags As Integer = 1) As NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileDialogResultEnum

        On Error GoTo L1
        Dim intResult As NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileDialogResultEnum = NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileDialogResultEnum.spDialogResultCancel
        Dim objDS As NTFSSuiteDomainScanner.ScanProfile
        objDS = New NTFSSuiteDomainScanner.ScanProfile
        With (objDS)
            If .Initialize(NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath, NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"), "2.1") = True Then
                objDS.ProfileDialogButtons = dialogButtons
                objDS.Flags = spFlags
                ' With a SQL Server back end, the shared BackEndDatabase setting is switched to
                ' MSAccess only for a second Initialize, then switched back before the dialog is
                ' shown. The restore line must stay directly after that call.
                If (NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer) Then
                    NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess
                    objDS.Initialize(NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath, NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"), "2.1")
                    NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer
                End If
                intResult = objDS.ShowProfileMgrDialog(varProfileInfo)
            End If
        End With
L0:
        ' Reached on both the normal and the error path, so the caller always receives intResult.
        ShowProfileManagerDialog = intResult
        Exit Function
L1:
        NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "ShowProfileManagerDialog")
        Resume L0

    End Function
End Module
End Namespace
