' Runs one scheduled grant-permissions task and records its outcome. The schedule's stored
' settings (folders, accounts, permissions, ACE type, apply-onto target and Y/N rule flags) are
' read through the Prepare helpers and copied onto a PermissionAnalyser. Each chosen option is
' echoed to the ValidatorInfo stream, Collect is run, and the status and errors are written to the
' same stream. A summary is then passed to AddGrantScheduleReport. Any runtime error is logged and
' the method exits through the shared cleanup label.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Math
Imports System.Security.Principal
Imports System.Security.AccessControl
Imports System.Runtime.InteropServices
Imports System.IO
Imports Microsoft.Win32
Imports System.Drawing.Printing
Imports Pelvera.ReportServices

Imports NTFSSecurityManagementSuite = Pelvera.NTFSSecurityManagementSuite
Imports NTFSAuditorAnalyser = Pelvera.NTFSAuditor.Analyser

Namespace NTFSManagerSchedule
Partial Class frmManagerExport
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Applies one grant schedule, identified by name, group and key, using settings read from
    ''' settingsSource. The last argument is never read. Nothing is returned; results go to the
    ''' ValidatorInfo stream and AddGrantScheduleReport.
    ''' </summary>
    Private Sub PrepareGrantFolderPermissionsReportEx(ByVal scheduleName As String, ByVal scheduleGroup As String, ByVal scheduleKey As String, ByVal settingsSource As String, unusedArg As String)
        ' Any error from here on is logged at L1, and control then resumes at L0 to clean up. If
        ' the error comes mid-run, stream lines already written stay written and
        ' AddGrantScheduleReport is skipped.
        On Error GoTo L1
        Dim aceType As String, allowInheritance As String, applyImmediate As String, applyOnto As String
        Dim unusedFlag1 As Boolean, unusedFlag2 As Boolean
        Dim copyInheritance As String, includeDescendants As String
        Dim tempObject1 As Object, tempObject2 As Object, tempObject3 As Object
        Dim accounts As List(Of String), permissions As List(Of String), selectedOptions As List(Of String), folderPaths As List(Of String)
        Dim addWithExisting As String
        Dim analyser As NTFSManagerAnalyser.PermissionAnalyser
        Dim reportObject As Object
        Dim exporter As ScheduleExporter
        Dim exportDone As Boolean
        Dim removeChildExplicit As String, removeInheritance As String
        Dim settings As Dictionary(Of String, String) = Nothing
        exporter = Nothing
        reportObject = Nothing
        Dim resetAll As String, resetExisting As String, exportFormat As String, exportFile As String, item As String
        Dim processed As Boolean
        Dim scheduleData() As Object = Nothing
        folderPaths = New List(Of String)
        accounts = New List(Of String)
        permissions = New List(Of String)
        aceType = String.Empty
        applyOnto = String.Empty
        applyImmediate = String.Empty
        resetAll = String.Empty
        resetExisting = String.Empty
        addWithExisting = String.Empty
        removeChildExplicit = String.Empty
        includeDescendants = String.Empty
        allowInheritance = String.Empty
        copyInheritance = String.Empty
        removeInheritance = String.Empty
        selectedOptions = New List(Of String)
        processed = False
        tempObject1 = Nothing
        tempObject3 = Nothing
        tempObject2 = Nothing
        unusedFlag2 = False
        exportDone = False
        exportFormat = String.Empty
        exportFile = String.Empty
        unusedFlag1 = False
        item = String.Empty
        ' The whole task depends on this call returning True. On False, nothing is collected,
        ' written or reported, and control drops to L0.
        If PrepareSharedFoldersList(scheduleName, scheduleGroup, scheduleKey, scheduleData, settingsSource) Then
            ' The later code reads these lists and strings as the calls left them. A value still
            ' at its initial empty state turns into a "False" flag, an empty list or a blank line
            ' below.
            PrepareSharedFolders(scheduleName, scheduleGroup, scheduleKey, folderPaths, settingsSource)
            PrepareAccountsList(scheduleName, scheduleGroup, scheduleKey, accounts, settingsSource)
            PreparePermissionsList(scheduleName, scheduleGroup, scheduleKey, permissions, settingsSource)
            PrepareAceType(scheduleName, scheduleGroup, scheduleKey, aceType, settingsSource)
            PrepareApplyonto(scheduleName, scheduleGroup, scheduleKey, applyOnto, applyImmediate, settingsSource)
            PrepareApplyRules(scheduleName, scheduleGroup, scheduleKey, resetAll, resetExisting, addWithExisting, removeChildExplicit, includeDescendants, allowInheritance, copyInheritance, removeInheritance, settingsSource)
            analyser = New NTFSManagerAnalyser.PermissionAnalyser
            analyser.GObj_DataHandler = objExport
            ' objExport must already be set: if it is Nothing, this line raises and the handler logs it.
            ' A schedule named Nightly gives the tab "Reports-Nightly".
            objExport.GStr_Tab = "Reports-" & scheduleName
            ' The connection settings are stored on the shared ADConnectionManager rather than on
            ' the analyser. They must be in place before Collect runs further down.
            NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = i.BackEndDatabase
            NTFSSecurityManagementSuiteCommon.ADConnectionManager.SQLServerName = i.SQLServerName
            NTFSSecurityManagementSuiteCommon.ADConnectionManager.SQLServerUserName = i.SQLServerUserName
            NTFSSecurityManagementSuiteCommon.ADConnectionManager.SQLServerUserPassword = i.SQLServerUserPassword
            NTFSSecurityManagementSuiteCommon.ADConnectionManager.CurrentAuthMode = i.CurrentAuthMode
            ' A stored format of "XLS" in any letter case becomes "XLSX", and every other value is
            ' kept as it is. Here the format only decides IsSQLExport.
            If Not String.Equals(objExport.Gstr_ExportFormat, "XLS", StringComparison.InvariantCultureIgnoreCase) Then
                exportFormat = objExport.Gstr_ExportFormat
            Else
                exportFormat = "XLSX"
            End If
            If exportFormat = "SQL" Then
                analyser.IsSQLExport = True
            Else
                analyser.IsSQLExport = False
            End If
            analyser.SharedFolderList = folderPaths
            analyser.SelectedAccounts = accounts
            analyser.ApplyPermissions = permissions
            analyser.SelectedAceTypes = aceType
            ' Each Y/N string is overwritten with the text of a Boolean. "Y" becomes "True", and
            ' anything else, including empty or lowercase "y", becomes "False". The If tests below
            ' convert that text back to a Boolean.
            If applyImmediate = "Y" Then applyImmediate = True Else applyImmediate = False
            analyser.ApplyImmediate = applyImmediate
            If resetAll = "Y" Then resetAll = True Else resetAll = False
            analyser.ResetAllPermissions = resetAll
            If resetExisting = "Y" Then resetExisting = True Else resetExisting = False
            analyser.ResetExistAccPermissions = resetExisting
            If addWithExisting = "Y" Then addWithExisting = True Else addWithExisting = False
            analyser.AddwithExistAccPermissions = addWithExisting
            If removeChildExplicit = "Y" Then removeChildExplicit = True Else removeChildExplicit = False
            analyser.RemoveChildExplicity = removeChildExplicit
            If includeDescendants = "Y" Then includeDescendants = True Else includeDescendants = False
            analyser.IncludeDescendants = includeDescendants
            If allowInheritance = "Y" Then allowInheritance = True Else allowInheritance = False
            analyser.AllowInheritance = allowInheritance
            If copyInheritance = "Y" Then copyInheritance = True Else copyInheritance = False
            analyser.CopyInheritance = copyInheritance
            If removeInheritance = "Y" Then removeInheritance = True Else removeInheritance = False
            analyser.RemoveInheritance = removeInheritance
            ' The echo order of options, paths, accounts, permissions, ACE type, apply-to and
            ' status is the layout of this task's entry in the stream.
            Me.ValidatorInfo.OpenStream.WriteLine("Selected Options:")
            ' The two account options exclude each other here. If both flags are Y, only "Add" is
            ' written and listed.
            If addWithExisting Then
                Me.ValidatorInfo.OpenStream.WriteLine(Space(3) & "Add the new permissions to the account's existing permissions")
                selectedOptions.Add("Add the new permissions to the account's existing permissions")
            ElseIf resetExisting Then
                Me.ValidatorInfo.OpenStream.WriteLine(Space(3) & "Replace the account's existing permissions with the new permissions")
                selectedOptions.Add("Replace the account's existing permissions with the new permissions")
            End If
            If resetAll Then
                Me.ValidatorInfo.OpenStream.WriteLine(Space(3) & "Remove all existing accounts and replace with the selected accounts and permissions")
                selectedOptions.Add("Remove all existing accounts and replace with the selected accounts and permissions")
            End If
            ' The inheritance choices are checked in the order allow, copy, remove. With allow=Y
            ' and remove=Y, only the allow line appears.
            If allowInheritance Then
                Me.ValidatorInfo.OpenStream.WriteLine(Space(3) & "Allow inherited permissions from this object's parent")
                selectedOptions.Add("Allow inherited permissions from this object's parent")
            ElseIf copyInheritance Then
                Me.ValidatorInfo.OpenStream.WriteLine(Space(3) & "Copy inherited permissions")
                selectedOptions.Add("Copy inherited permissions")
            ElseIf removeInheritance Then
                Me.ValidatorInfo.OpenStream.WriteLine(Space(3) & "Remove inherited permissions")
                selectedOptions.Add("Remove inherited permissions")
            End If
            ' This option and the descendants option below are written to the stream but not added
            ' to selectedOptions. The report at the end therefore lists only the options above.
            If removeChildExplicit Then
                Me.ValidatorInfo.OpenStream.WriteLine(Space(3) & "Replace all child object existing permissions with inheritable permissions from this object")
            End If
            If includeDescendants Then
                Me.ValidatorInfo.OpenStream.WriteLine(Space(3) & "Also apply the above to subfolders and files that do not have inheritance set (non-inherited folders and files)")
            End If
            Me.ValidatorInfo.OpenStream.WriteLine("Folder/File Path:")
            For Each folderPath As String In folderPaths
                Me.ValidatorInfo.OpenStream.WriteLine(Space(3) & folderPath)
            Next
            Me.ValidatorInfo.OpenStream.WriteLine("Accounts:")
            For Each account As String In accounts
                Me.ValidatorInfo.OpenStream.WriteLine(Space(3) & account)
            Next
            ' Only "Allow", in any letter case, gets the Allow heading. Every other value, such as
            ' "Deny" or an empty string, is written under the Deny heading.
            If String.Equals(aceType, "Allow", StringComparison.InvariantCultureIgnoreCase) Then
                Me.ValidatorInfo.OpenStream.WriteLine("Allow Permissions:")
                For Each allowPermission As String In permissions
                    Me.ValidatorInfo.OpenStream.WriteLine(Space(3) & allowPermission)
                Next
            Else
                Me.ValidatorInfo.OpenStream.WriteLine("Deny permission:")
                For Each denyPermission As String In permissions
                    Me.ValidatorInfo.OpenStream.WriteLine(Space(3) & denyPermission)
                Next
            End If
            Me.ValidatorInfo.OpenStream.WriteLine("ACE Type:")
            Me.ValidatorInfo.OpenStream.WriteLine(Space(3) & aceType)
            ' SelectedApplyonto is the last analyser property set before Collect.
            analyser.SelectedApplyonto = applyOnto
            Me.ValidatorInfo.OpenStream.WriteLine("Apply to:")
            Me.ValidatorInfo.OpenStream.WriteLine(Space(3) & applyOnto)
            ' Collect performs the work using every property set above. The
            ' "GrantRulesTaskScheduler" argument is passed as a literal. Its outcome is read back
            ' only through IsErrorFreeStatus and ErrorDescription.
            analyser.Collect("GrantRulesTaskScheduler")
            Me.ValidatorInfo.OpenStream.WriteLine("Task Status:")
            ' When the status is not error-free, each entry of ErrorDescription is written on its
            ' own indented line.
            If analyser.IsErrorFreeStatus Then
                Me.ValidatorInfo.OpenStream.WriteLine(Space(3) & "Task completed successfully.")
            Else
                Me.ValidatorInfo.OpenStream.WriteLine(Space(3) & "Task completed with the following errors.")
                Me.ValidatorInfo.OpenStream.WriteLine("Errors:")
                For Each errorText As String In analyser.ErrorDescription
                    Me.ValidatorInfo.OpenStream.WriteLine(Space(3) & errorText)
                Next
            End If
            ' The blank line separates this schedule's entry from whatever is written to the
            ' stream next.
            Me.ValidatorInfo.OpenStream.WriteLine()
            ' The same lists and strings echoed above are reused for the report, together with the
            ' analyser's final status and error list. The "<Grant permissions>" label is passed as
            ' written.
            AddGrantScheduleReport("<Grant permissions>", folderPaths, accounts, permissions, aceType, applyOnto, selectedOptions, analyser.IsErrorFreeStatus, analyser.ErrorDescription)
            analyser = Nothing
        End If
L0:
        ' L0 is reached both after a normal run and after an error is logged, so the references
        ' are released on either path.
        If Not IsNothing(scheduleData) Then
            scheduleData = Nothing
        End If
        analyser = Nothing
        reportObject = Nothing
        Exit Sub
L1:
        ' The error number and description are logged under "Schedule" together with this method's
        ' name. Resume L0 clears the error and continues at the cleanup instead of passing the
        ' error to the caller.
        NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Schedule", "PrepareGrantFolderPermissionsReportEx")
        Resume L0
    End Sub

End Class
End Namespace
