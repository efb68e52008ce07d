' Works out where the suite keeps its shared data, handles moving that folder, and supplies small
' WinForms and directory helpers. RetrieveDataFromConfiguration reads the deserialized product
' configuration, or falls back to a shell folder, and RefreshConfigurationData stores the result
' in CommonUserDataPath. OnAppDataFolderChanged and CopyDirectoryRecursively both rely on that
' variable. When the data folder changes, the new path is serialized first and the variable
' refreshed, and only then are old settings copied or moved, after the user confirms.
' ShowAboutDialog sets up the evaluation component, passes it the paths and callbacks, and
' afterwards calls CheckEval for each module.
Imports System.DirectoryServices
Imports System.IO
Imports System.Data
Imports System.Data.SqlClient
Imports System.Management
Imports System.Security.Principal
Imports System.ServiceModel
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Text
Imports NTFSSecurityManagementSuiteCommon.ProductConfiguration

Partial Public Module mGlob
    ' This is the module version number for shared
    Private ObjCommonApplicationData As String
    ''' <summary>
    ''' Returns the data folder, which always ends in the product folder name. It comes from the
    ''' configuration file when that file exists, otherwise from a shell folder, and from the
    ''' Personal special folder if anything throws. Example: a CommonAppPath of "D:\Data" becomes
    ''' "D:\Data\" plus the product name, while a path that already ends in that name, in any letter
    ''' case, is returned unchanged.
    ''' </summary>
    Public Function RetrieveDataFromConfiguration() As String
        Dim retAppdataFolder As String = String.Empty
        Dim strerrorstring As String = String.Empty
        Try

            If System.IO.File.Exists(ConfigurationFilePath) Then
                ' Deserialize must run before ProductConfig is read, so the values come from the
                ' file just found.
                ProductConfiguration.ConfigurationManager.Deserialize()
                ' The case-insensitive suffix test keeps the product folder name from being
                ' appended twice.
                If ProductConfiguration.ConfigurationManager.ProductConfig.CommonAppPath.EndsWith("Pelvera NTFS Security Management Suite", StringComparison.InvariantCultureIgnoreCase) Then
                    retAppdataFolder = ProductConfiguration.ConfigurationManager.ProductConfig.CommonAppPath
                Else
                    retAppdataFolder = Path.Combine(ProductConfiguration.ConfigurationManager.ProductConfig.CommonAppPath, "Pelvera NTFS Security Management Suite")
                End If
            Else
                Dim intFolder As Integer
                Dim objBuilder As New System.Text.StringBuilder(300)
                ' Folder id 46 is passed to SHGetFolderPath, which writes the folder into the
                ' 300-character builder.
                intFolder = 46
                SHGetFolderPath(IntPtr.Zero, intFolder, IntPtr.Zero, 0, objBuilder)
                retAppdataFolder = System.IO.Path.Combine(objBuilder.ToString, "Pelvera NTFS Security Management Suite")
            End If
        Catch ex As Exception
            strerrorstring = ex.Message
            ' Any failure, including an unreadable configuration, falls back to the Personal
            ' folder; the message is kept in strerrorstring but is not returned.
            retAppdataFolder = System.IO.Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal), "Pelvera NTFS Security Management Suite")
        End Try
        Return retAppdataFolder
    End Function
    ''' <summary>
    ''' Appends the file name to the ProgramData value from RetrieveDataFromInstallState. With
    ''' IncludeBackSlash, a separator is inserted only when the base lacks a trailing one, so
    ''' "C:\PD" and "a.log" give "C:\PD\a.log". Without it, the name is joined directly.
    ''' </summary>
    Public Function CurrentPathNew(ByRef AStr_FileName As String, Optional IncludeBackSlash As Boolean = True) As String

        Dim strPath As String
        If IncludeBackSlash Then
            strPath = RetrieveDataFromInstallState("ProgramData") & IIf(Microsoft.VisualBasic.Right(RetrieveDataFromInstallState("ProgramData"), 1) <> "\", "\", "") & AStr_FileName
        Else
            strPath = RetrieveDataFromInstallState("ProgramData") & AStr_FileName
        End If

        Return strPath
    End Function
    ''' <summary>
    ''' Re-derives CommonUserDataPath so that code running after a configuration change sees the new
    ''' folder.
    ''' </summary>
    Public Sub RefreshConfigurationData()
        CommonUserDataPath = RetrieveDataFromConfiguration()
    End Sub
    ''' <summary>
    ''' Order matters here: the new path is saved and then re-derived, so the real target can be a
    ''' product-named child of DestinationFolderPath. Old contents are handled only when the old and
    ''' new full paths differ, compared without case, and the source ends in "\" plus the product
    ''' folder name. Any error is reported in a message box instead of being raised.
    ''' </summary>
    Private Sub OnAppDataFolderChanged(SrcFolderPath As String, DestinationFolderPath As String)
        ' update config file

        Try
            ProductConfiguration.ConfigurationManager.ProductConfig.CommonAppPath = DestinationFolderPath
            ProductConfiguration.ConfigurationManager.Serialize()
            RefreshConfigurationData()
            ' The folder is created first because setting CurrentDirectory to a missing folder
            ' would throw.
            If Not Directory.Exists(CommonUserDataPath) Then
                System.IO.Directory.CreateDirectory(CommonUserDataPath)
            End If

            System.Environment.CurrentDirectory = CommonUserDataPath
            Dim NewFolder As New DirectoryInfo(CommonUserDataPath)
            Dim IsNewPathUnderPrevious As Boolean
            Dim OldFolder As New DirectoryInfo(SrcFolderPath)
            ' The appended backslash stops "C:\Data2" from counting as inside "C:\Data".
            IsNewPathUnderPrevious = NewFolder.FullName.StartsWith(OldFolder.FullName & "\")
            'copy files and folder to new folder if old path is not equal to new path.
            If (String.Compare(OldFolder.FullName, NewFolder.FullName, StringComparison.InvariantCultureIgnoreCase) <> 0) AndAlso
            SrcFolderPath.EndsWith("\Pelvera NTFS Security Management Suite", StringComparison.InvariantCultureIgnoreCase) Then
                'Show dialog with options for an existing settings
                Dim frmSettingExport As New Dialogs.SettingsCopierConfirmationDialog()
                Dim result As DialogResult = New DialogResult()
                result = frmSettingExport.ShowDialog()
                ' The flag is set as soon as the dialog has been shown, whatever the user chose.
                blnIsPathChanged = True
                If result = System.Windows.Forms.DialogResult.OK Then
                    ' The dialog's choice selects moving rather than copying.
                    Dim blnMoveSettings As Boolean = (frmSettingExport.SettingsCopierConfirmationDialogResult = Dialogs.SettingsCopierConfirmationType.MoveSettings)
                    ObjCommonApplicationData = OldFolder.FullName
                    CopyDirectoryRecursively(OldFolder, NewFolder, blnMoveSettings)
                Else
                    ' When the user declines, the new folder still gets an empty Settings
                    ' subfolder.
                    Directory.CreateDirectory(CommonUserDataPath + "\Settings")
                End If
            Else
                ' Reached when the paths are equal or the old path does not end in the product
                ' folder name.
                WriteToLog(0, "Move or Copy operation not triggered", "Common", "onappdatafolderchange")
            End If
        Catch ex As Exception
            MessageBox.Show("The following error has occurred on changing Application Data Folder: " & vbCrLf & vbCrLf & ex.Message, "Pelvera NTFS Security Management Suite", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub
    ''' <summary>
    ''' Converts the component's evaluation type to EvalTypeEnum with CType; a conversion error is
    ''' logged, not raised.
    ''' </summary>
    Private Sub OnLicenseActivated(evalType As FENNODEXEvalType, bSendRegistrationToServer As Boolean)
        Try


            Dim fennodexEvalType As EvalTypeEnum = CType(evalType, EvalTypeEnum)

        Catch ex As Exception
            WriteToLog(0, ex.Message, "Common", "OnLicenseActivated")
        End Try
    End Sub
    ''' <summary>
    ''' Opens the vendor web page through the shell; if that fails, the error is shown in a message
    ''' box.
    ''' </summary>
    Private Sub OnProductUpgrade(ByVal bUpdateAutomatically As Boolean)
        Try
            ' Can check the appropriate flag should you want to
            System.Diagnostics.Process.Start("http://www.pelvera.com")

        Catch e As Exception
            MessageBox.Show(e.Message, "OnProductUpgrade", MessageBoxButtons.OK)
        End Try
    End Sub
    ''' <summary>
    ''' Copies or moves the files of one level, then recurses into each subfolder through a matching
    ''' subfolder created under destination. Errors on a single file or subfolder are logged and
    ''' skipped, so one locked item does not stop the rest. CopyTo is called without overwrite, so a
    ''' file already at the target raises an error, which is logged and skipped.
    ''' </summary>
    Private Sub CopyDirectoryRecursively(ByVal source As DirectoryInfo, ByVal destination As DirectoryInfo, Optional MoveFiles As Boolean = False)
        Try
            If MoveFiles Then
                For Each F As IO.FileInfo In source.GetFiles
                    Try
                        F.MoveTo(Path.Combine(destination.FullName, F.Name))
                    Catch ex As Exception
                        WriteToLog(Err.Number, Err.Description, "Common-CopyDirectoryRecursively", "MoveFiles")
                    End Try
                Next
            Else
                For Each F As IO.FileInfo In source.GetFiles()
                    Try
                        F.CopyTo(Path.Combine(destination.FullName, F.Name))

                    Catch ex As Exception
                        WriteToLog(Err.Number, Err.Description, "Common", "CopyDirectoryRecursively-CopyFiles")
                    End Try
                Next
            End If
            For Each DC As IO.DirectoryInfo In source.GetDirectories
                ' Skips the current data folder, trimming trailing backslashes so both forms
                ' match. Without this, a new folder inside the old one would be copied into itself
                ' again on each pass. Example: old "C:\A\P" and new "C:\A\P\B\P" would otherwise
                ' recurse into B\P.
                If String.Compare(DC.FullName.TrimEnd("\"c), New DirectoryInfo(CommonUserDataPath).FullName.TrimEnd("\"c), StringComparison.InvariantCultureIgnoreCase) = 0 Then Continue For
                Try
                    CopyDirectoryRecursively(DC, destination.CreateSubdirectory(DC.Name), MoveFiles)
                Catch ex As Exception
                    WriteToLog(Err.Number, Err.Description, "Common", "CopyDirectoryRecursively -Recursive")
                End Try
            Next
            ' In move mode, the source is deleted only if no files or subfolders are left;
            ' anything left behind is logged instead.
            If MoveFiles Then
                Try
                    Dim childDirectories() As String
                    childDirectories = Directory.GetDirectories(source.FullName)
                    If childDirectories.Length = 0 Then
                        Dim Files() As String
                        Files = Directory.GetFiles(source.FullName)
                        If Files.Length = 0 Then
                            source.Delete()

                        Else
                            WriteToLog(Err.Number, Err.Description, "Common", "CopyDirectoryRecursively-Delete empty directory")
                        End If
                    Else
                        WriteToLog(Err.Number, Err.Description, "Common", "CopyDirectoryRecursively-Delete empty directory-The directory still contains some sub-directories")
                    End If
                Catch ex As Exception
                    WriteToLog(Err.Number, Err.Description, "Common", "CopyDirectoryRecursively-Delete empty directory")
                End Try

            End If

        Catch ex As Exception
            MessageBox.Show("Unable to copy existing settings to the new location due to the following error" & vbCrLf & vbCrLf & ex.Message, "Pelvera NTFS Security Management Suite", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            WriteToLog(Err.Number, Err.Description, "Common", "CopyDirectoryRecursively")
        End Try

    End Sub
    ''' <summary>
    ''' Returns True when any process with this name is found, and also True when the lookup throws,
    ''' so a failed check counts as running. The name is given without an extension, as
    ''' GetProcessesByName expects.
    ''' </summary>
    Public Function EnsureApplicationInstanceRunning() As Boolean
        EnsureApplicationInstanceRunning = False

        Dim runningProcesses() As Process = Nothing

        Try
            runningProcesses = System.Diagnostics.Process.GetProcessesByName("NTFS Security Management Suite")
            If runningProcesses IsNot Nothing AndAlso runningProcesses.Length > 0 Then
                EnsureApplicationInstanceRunning = True
                Exit Function
            End If

            runningProcesses = Nothing

            ' The same lookup is repeated when the first finds nothing.
            runningProcesses = System.Diagnostics.Process.GetProcessesByName("NTFS Security Management Suite")

            If runningProcesses IsNot Nothing AndAlso runningProcesses.Length > 0 Then
                EnsureApplicationInstanceRunning = True
            End If
        Catch ex As InvalidOperationException
            EnsureApplicationInstanceRunning = True
            WriteToLog(Err.Number, Err.Description, "Common", "EnsureApplicationInstanceRunning")
        Catch ex As Exception
            EnsureApplicationInstanceRunning = True
            WriteToLog(Err.Number, Err.Description, "Common", "EnsureApplicationInstanceRunning")
        End Try
    End Function
    Public Sub ShowAboutDialog(ByVal parent As Form, ByVal productLogo As System.Drawing.Bitmap, Optional loadAtStartup As Boolean = False)

        Dim fennodexEvalType As EvalTypeEnum
        Dim objFennodexEval As vVs0A1 = Nothing
        Dim fdf As String
        Try
            objFennodexEval = New vVs0A1
            If Not objFennodexEval Is Nothing Then
                objFennodexEval.CmpnyName(CommonApplicationPath)
                objFennodexEval.AppName("Pelvera NTFS Security Management Suite")
                objFennodexEval.AppShortName(gstrProductShortName)
                objFennodexEval.AppVersion(VersionNumber)
                objFennodexEval.Cp(CopyRight)
                objFennodexEval.EvalValidation("Pelvera NTFS Security Management Suite", False)
                fennodexEvalType = CType(gFennodexEvalType, EvalTypeEnum)


                objFennodexEval.ModuleVersionList.Add("NTFS Security Auditor", gstrNTFSAuditorModuleVersion)
                objFennodexEval.ModuleVersionList.Add("NTFS Security Manager", gstrNTFSManagerModuleVersion)
                objFennodexEval.ModuleVersionList.Add("NTFS Change Auditor", gstrNTFSChangeAuditorModuleVersion)
                fdf = CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True)
                ' The error log path is built with CurrentPath, including a separator.
                objFennodexEval.HideSystemErrorEmailTab(CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True))
                objFennodexEval.ShowDialog(parent, loadAtStartup, productLogo, ProgramFilePath("", True), CommonAppDataPath, CommonUserDataPath, NTFS_AUDITOR, False, AppDataFolderChangedCallback, LicenseActivatedCallback, ProductUpgradeCallback)
                CheckEval(False, "NTFS Security Auditor", gstrNTFSAuditorModuleVersion)
                CheckEval(False, "NTFS Security Manager", gstrNTFSManagerModuleVersion)
                CheckEval(False, "NTFS Change Auditor", gstrNTFSChangeAuditorModuleVersion)
                objFennodexEval = Nothing
            Else
                MessageBox.Show("Unable to create evaluation component", GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch ex As Exception
            MessageBox.Show("Unable to create evaluation component", GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Fills the combo with saved profiles, adds the current Windows user if missing, and selects
    ''' that user. Because the user is always present, the lookup used for selection finds an entry.
    ''' FindStringExact ignores letter case, so "DOM\Bob" matches "dom\bob" and no duplicate is
    ''' added.
    ''' </summary>
    Public Sub LoadExistingProfiles(ByRef cboUserName As ComboBox)

        Dim oProfiles As New List(Of String)
        Dim nindex As Integer = 0
        Try
            'Empty existing Items
            cboUserName.Items.Clear()
            'Add Profile Members
            oProfiles = ProfileManagment.GetProfiles
            cboUserName.Items.AddRange(oProfiles.ToArray)
            If cboUserName.Items.Count > 0 Then
                nindex = cboUserName.FindStringExact(My.User.Name)
                If nindex = -1 Then
                    cboUserName.Items.Add(My.User.Name)
                End If

            Else
                cboUserName.Items.Add(My.User.Name)
            End If
            If cboUserName.Items.Count > 0 Then
                Dim nIndexSelect As Integer = 0

                nIndexSelect = cboUserName.FindStringExact(My.User.Name)
                cboUserName.SelectedIndex = nIndexSelect
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Common-mGlob", "LoadExistingProfiles")
        End Try
    End Sub
    ''' <summary>
    ''' Lists the first column of each connection row whose IsServer flag is True, so the combo
    ''' shows server connections only.
    ''' </summary>
    Public Sub LoadExistingServer(ByRef cboServerName As ComboBox)

        Dim objColServers As New List(Of String)
        Dim nindex As Integer = 0
        Dim blnadd As Boolean = False
        Dim strMachinepath As String = String.Empty
        Try
            Cursor.Current = Cursors.WaitCursor
            'Empty existing Items
            cboServerName.Items.Clear()
            'Add Profile Members
            For Each row As DataRow In ADConnectionManager.ConnectionTable.Rows

                ' AndAlso keeps a DBNull flag from reaching the Boolean comparison.
                If Not IsDBNull(row("IsServer")) AndAlso row("IsServer") = True Then
                    objColServers.Add(row(0))
                End If
            Next
            cboServerName.Items.AddRange(objColServers.ToArray)
            Cursor.Current = Cursors.Default
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Common-mGlob", "LoadExistingServer")
        End Try
    End Sub
    ''' <summary>
    ''' Returns False only for Enter and Space, so only those keys act on the selected node. Every
    ''' other code returns True, for example Keys.A.
    ''' </summary>
    Public Function IgnoreKeyboardInputForNodeSelection(ByRef KeyCode As Short) As Boolean

        Select Case KeyCode
            Case System.Windows.Forms.Keys.Enter
                IgnoreKeyboardInputForNodeSelection = False
            Case Keys.Space
                IgnoreKeyboardInputForNodeSelection = False
            Case Else
                IgnoreKeyboardInputForNodeSelection = True
        End Select
    End Function
    ''' <summary>
    ''' Counts checked direct children by walking from FirstNode through NextNode; grandchildren are
    ''' not counted. The loop tests Checked before checking for Nothing, so ANode must have at least
    ''' one child.
    ''' </summary>
    Public Function GetChildSelCount(ByRef ANode As TreeNode) As Short

        Dim tnCurNode As TreeNode
        Dim sStateSelCount As Short
        tnCurNode = ANode.FirstNode
        Do
            If tnCurNode.Checked Then
                sStateSelCount = sStateSelCount + 1
            End If
            tnCurNode = tnCurNode.NextNode
        Loop While Not (tnCurNode Is Nothing)
        GetChildSelCount = sStateSelCount
    End Function
    ''' <summary>
    ''' Asks DsGetDcName for a controller of the named domain with no flags. On success, it copies
    ''' the structure out of the unmanaged buffer, frees the buffer, and sets blnIsDNS when the
    ''' address type is DS_INET_ADDRESS. For empty input or a failed call, it returns whatever the
    ''' freshly constructed DomainControllerInfo holds.
    ''' </summary>
    Public Function GetPDCName(strInputtedDomainName As String, Optional ByRef blnIsDNS As Boolean = False) As String

        Dim pdcPointer = IntPtr.Zero
        Dim pdcInfo As New DomainControllerInfo

        Try
            If Not String.IsNullOrEmpty(strInputtedDomainName) Then
                Dim dcoperationval As Integer = DsGetDcName("", strInputtedDomainName, 0, "", DSGETDCNAME_FLAGS.DS_FLAGS_NONE, pdcPointer)
                If dcoperationval = Win32RetunvalueErrorCodeEnum.ErrorSuccess Then
                    ' The structure is marshalled before NetApiBufferFree releases the buffer it
                    ' is read from.
                    pdcInfo = CType(Marshal.PtrToStructure(pdcPointer, GetType(DomainControllerInfo)), DomainControllerInfo)
                    If Not IsNothing(pdcPointer) Then NetApiBufferFree(pdcPointer)
                    If pdcInfo.DomainControllerAddressType = DSAddressType.DS_INET_ADDRESS Then
                        blnIsDNS = True
                    Else
                        blnIsDNS = False
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Common-mGlob", "GetPDCName")
        End Try

        Return pdcInfo.DomainControllerName
    End Function
End Module
