' Imports an exported permissions report (CSV) into the shared dtCSVSource table, maps a pair of
' flag codes to "Apply To" text, and sets up a bounded dataflow pipeline that feeds ReportStruct
' items to TraverseFolderDetails in parallel. ConvertCSVToDataTable reads the whole file and, for
' quoted files, hides the commas inside fields as "^^". It then checks the report header and
' title, loads the rows, restores the commas and appends them to dtCSVSource. Imports accumulate
' across calls. A rejected file adds no rows, and a failing one has its partial rows rolled back.
Imports System.IO
Imports System.Threading.Tasks.Dataflow
Imports NTFSSecurityManagementSuiteCommon

Partial Public Class BuiltinReports

    ''' <summary>
    ''' Set to False whenever ConvertCSVToDataTable rejects a file; this is the only write to it
    ''' shown here.
    ''' </summary>
    Private Setcondition_Active As Boolean
    ''' <summary>
    ''' Accumulates rows from every successful import; its seven columns are created on the first
    ''' call only.
    ''' </summary>
    Private dtCSVSource As New DataTable

    Dim bufferBlockFolderDetails As BufferBlock(Of ReportStruct)
    Dim actionBlockFolderDetails As ActionBlock(Of ReportStruct)
    ''' <summary>
    ''' Must run before items are offered to bufferBlockFolderDetails. Both blocks are bounded to
    ''' the processor count, so Post returns False and SendAsync waits while they are full.
    ''' Completing the buffer also completes the action block, so awaiting the action block's
    ''' Completion waits for all queued items.
    ''' </summary>
    Private Sub LinkToFolderDetails()
        Try
            bufferBlockFolderDetails = New BufferBlock(Of ReportStruct)(New DataflowBlockOptions() With {.BoundedCapacity = Environment.ProcessorCount})
            actionBlockFolderDetails = New ActionBlock(Of ReportStruct)(Function(pr)
                                                                            Return TraverseFolderDetails(pr)
                                                                        End Function, New ExecutionDataflowBlockOptions() With {.BoundedCapacity = Environment.ProcessorCount, .MaxDegreeOfParallelism = Environment.ProcessorCount})
            bufferBlockFolderDetails.LinkTo(actionBlockFolderDetails, New DataflowLinkOptions() With {.PropagateCompletion = True})
        Catch ex As Exception
            ' Failures are only logged, so the block fields can stay Nothing if construction
            ' threw.
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "LinkToFolderDetails")
        End Try
    End Sub

#Region "Branch"

    ''' <summary>
    ''' Cases are tested in order and the first true one wins. PFlag 0 or 1 gives text that includes
    ''' "This folder", while PFlag 2 or 3 drops it. For example, iFlag=1 with PFlag=3 gives
    ''' "Subfolders only". Any pair not listed, such as iFlag=0 with PFlag=2, returns an empty
    ''' string.
    ''' </summary>
    Public Function GetApplyTo(ByVal iFlag As Int16, ByVal PFlag As Int16, ByVal path As String) As Object
        Dim strAppTo As String = String.Empty
        Select Case True
            Case (iFlag = 0 And PFlag = 0)
                ' Only the 0/0 pair checks the disk; a path that no longer exists or cannot be
                ' seen reports "This file only".
                If Directory.Exists(path) Then
                    strAppTo = "This folder only"
                Else
                    strAppTo = "This file only"
                End If

            Case (iFlag = 3 And PFlag = 0), (iFlag = 3 And PFlag = 1)
                strAppTo = "This folder, subfolders and files"

            Case (iFlag = 1 And PFlag = 0), (iFlag = 1 And PFlag = 1)
                strAppTo = "This folder and subfolders"

            Case (iFlag = 2 And PFlag = 0), (iFlag = 2 And PFlag = 1)
                strAppTo = "This folder and files"

            Case (iFlag = 3 And PFlag = 2), (iFlag = 3 And PFlag = 3)
                strAppTo = "Subfolders and files only"

            Case (iFlag = 1 And PFlag = 2), (iFlag = 1 And PFlag = 3)
                strAppTo = "Subfolders only"

            Case (iFlag = 2 And PFlag = 2), (iFlag = 2 And PFlag = 3)
                strAppTo = "Files only"

        End Select
        Return strAppTo
    End Function

    ''' <summary>
    ''' The imported data is left in dtCSVSource, and callers read it from there.
    ''' </summary>
    Private Function ConvertCSVToDataTable(ByVal pstrCSVFilePath As String) As Object

        Dim lstrLines() As String
        Dim lstrFields() As String
        Dim lintLoopIterator As Integer
        Dim ldtDatatableColumn As DataRow
        Dim strCSVLine As String = String.Empty
        ldtDatatableColumn = Nothing
        ' -1 tells the Catch block that the row count was never recorded, so nothing is removed if
        ' the failure happens before that point.
        Dim lintRowsBefore As Integer = -1
        Dim dt_Temp As New DataTable()

        Try

            If dtCSVSource.Columns.Count = 0 Then
                dtCSVSource.Columns.Add("Folder Path", GetType(String))
                dtCSVSource.Columns.Add("Sub-Folders", GetType(String))
                dtCSVSource.Columns.Add("User Name", GetType(String))
                dtCSVSource.Columns.Add("Access Type", GetType(String))
                dtCSVSource.Columns.Add("Inherited", GetType(String))
                dtCSVSource.Columns.Add("Permissions", GetType(String))
                dtCSVSource.Columns.Add("Apply To", GetType(String))
            End If
            lintRowsBefore = dtCSVSource.Rows.Count
            ' FileShare.ReadWrite lets the file be read while another process still has it open
            ' for writing.
            Using lfs As New FileStream(pstrCSVFilePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                Using objread As New StreamReader(lfs)
                    objread.DiscardBufferedData()
                    strCSVLine = ""
                    strCSVLine = objread.ReadToEnd()
                    ' Only files whose first character is a quote are rewritten, and unquoted
                    ' files keep their commas as they are. Trace for "a,b","c": it becomes
                    ' "a,b"|"c", then "a^^b"|"c", then "a^^b,"c", then "a^^b,c", and finally
                    ' a^^b,c. Commas inside a field survive as ^^ and are restored per field
                    ' below.
                    If strCSVLine.StartsWith("""") Then
                        strCSVLine = strCSVLine.Replace(""",", """|")
                        strCSVLine = strCSVLine.Replace(",", "^^")
                        strCSVLine = strCSVLine.Replace("""|", ",")
                        strCSVLine = strCSVLine.Replace(",""", ",")
                        strCSVLine = strCSVLine.Replace("""", "")
                        objread.DiscardBufferedData()
                        objread.Close()
                    End If
                End Using
                lfs.Dispose()
            End Using
            ' The text is round-tripped through a temporary file only so ReadAllLines can split it
            ' into lines. The file sits next to CurrentPath("") and is deleted right away.
            Dim path As String = CurrentPath("") & "\" & "temporary.csv"
            File.WriteAllText(path, strCSVLine)
            lstrLines = System.IO.File.ReadAllLines(path)
            File.Delete(path)

            ' The file needs at least three lines; a shorter one throws here and ends in the Catch
            ' block.
            Dim strcheck1 As String = lstrLines(0)
            Dim strcheck2 As String = lstrLines(2)
            Dim SplitedArrayH As String() = strcheck1.Split(New [Char]() {","c})
            Dim SplitedArray1 As String() = strcheck2.Split(New [Char]() {","c})
            ' The report title is expected in the second field of line index 2.
            Dim ValueColumn As String = SplitedArray1(1).ToString
            Dim Valueheck As String = SplitedArrayH(0).ToString

            If Valueheck.Contains("NTFS Security Auditor") Then
                If ValueColumn.Contains("List of permissions for folders") Or ValueColumn.Contains("List of permissions for files") Or
                    ValueColumn.Contains("List of permissions for specific users and groups on folders") Or ValueColumn.Contains("List of permissions for specific users and groups on files") Then

                    Dim strUserNames As String = String.Empty
                    Dim strUN0 As String() = Nothing
                    ' Data starts on the line after the header. That is index 6 when the header is
                    ' at index 5, or 5 when it is at index 4. If neither line contains "User
                    ' Name", dt_Temp has no columns and the first row assignment throws.
                    Dim lintFirstRow As Integer = 6

                    If lstrLines(5).ToString.Contains("User Name") Then
                        strUserNames = lstrLines(5).ToString
                        strUN0 = strUserNames.Split(New [Char]() {","c})
                        For Each colName As String In strUN0
                            dt_Temp.Columns.Add((colName), GetType(String))
                        Next

                    ElseIf lstrLines(4).ToString.Contains("User Name") Then
                        lintFirstRow = 5
                        strUserNames = lstrLines(4).ToString
                        strUN0 = strUserNames.Split(New [Char]() {","c})
                        For Each colName As String In strUN0
                            dt_Temp.Columns.Add((colName), GetType(String))
                        Next

                    End If
                    For lintLoopIterator = lintFirstRow To lstrLines.Length - 1
                        lstrFields = lstrLines(lintLoopIterator).Split(New [Char]() {","c})
                        ldtDatatableColumn = dt_Temp.Rows.Add()
                        ' A line with more fields than header columns throws here. A line with
                        ' fewer leaves DBNull cells, and CStr then throws on them below. Both
                        ' cases lead to the rollback.
                        ldtDatatableColumn.ItemArray = lstrFields.ToArray
                    Next

                    Dim results As DataRow() = dt_Temp.[Select]()
                    Dim strFolderPath As String
                    Dim strSubFolders As String
                    Dim strAccessType As String
                    Dim strInherited As String
                    Dim strUserPermissions As String
                    Dim strUserName As String
                    Dim strApplyTo As String


                    ' File reports supply "Folder/File Path" and "Folder/File Name", which fill
                    ' the "Folder Path" and "Sub-Folders" positions of dtCSVSource. Both branches
                    ' read the "Security" column into "Permissions".
                    If ValueColumn.Contains("List of permissions for files") Or ValueColumn.Contains("List of permissions for specific users and groups on files") Then
                        For i As Integer = 0 To results.Length - 1 Step 1
                            strFolderPath = CStr(results(i)("Folder/File Path"))
                            strFolderPath = strFolderPath.Replace("^^", ",")
                            strSubFolders = CStr(results(i)("Folder/File Name"))
                            strSubFolders = strSubFolders.Replace("^^", ",")
                            strUserName = CStr(results(i)("User Name"))
                            strUserName = strUserName.Replace("^^", ",")
                            strAccessType = CStr(results(i)("Access Type"))
                            strAccessType = strAccessType.Replace("^^", ",")
                            strInherited = CStr(results(i)("Inherited"))
                            strInherited = strInherited.Replace("^^", ",")
                            strUserPermissions = CStr(results(i)("Security"))
                            strUserPermissions = strUserPermissions.Replace("^^", ",")
                            ' Surrounding spaces are removed so permission text compares
                            ' consistently across imports.
                            Dim strTrimmedPermissions As String = strUserPermissions.ToString.Trim
                            strApplyTo = CStr(results(i)("Apply To"))
                            strApplyTo = strApplyTo.Replace("^^", ",")
                            ' When ExcludeInheritance is set, rows whose Inherited value, after
                            ' the ^^ restore, exactly equals BuiltinReports.YES are skipped.
                            If ExcludeInheritance = True Then
                                If strInherited = BuiltinReports.YES Then
                                    'Do not do anything, if inherited is "YES" and included inheritance is "NO"
                                Else
                                    dtCSVSource.Rows.Add(strFolderPath, strSubFolders, strUserName, strAccessType, strInherited, strTrimmedPermissions, strApplyTo)
                                End If
                            Else
                                dtCSVSource.Rows.Add(strFolderPath, strSubFolders, strUserName, strAccessType, strInherited, strTrimmedPermissions, strApplyTo)
                            End If
                        Next
                    Else
                        For i As Integer = 0 To results.Length - 1 Step 1
                            strFolderPath = CStr(results(i)("Folder Path"))
                            strFolderPath = strFolderPath.Replace("^^", ",")
                            strSubFolders = CStr(results(i)("Sub-Folders"))
                            strSubFolders = strSubFolders.Replace("^^", ",")
                            strUserName = CStr(results(i)("User Name"))
                            strUserName = strUserName.Replace("^^", ",")
                            strAccessType = CStr(results(i)("Access Type"))
                            strAccessType = strAccessType.Replace("^^", ",")
                            strInherited = CStr(results(i)("Inherited"))
                            strInherited = strInherited.Replace("^^", ",")
                            strUserPermissions = CStr(results(i)("Security"))
                            strUserPermissions = strUserPermissions.Replace("^^", ",")
                            Dim strTrimmedPermissions As String = strUserPermissions.ToString.Trim
                            strApplyTo = CStr(results(i)("Apply To"))
                            strApplyTo = strApplyTo.Replace("^^", ",")
                            ' Same inheritance filter as in the file branch, applied to folder
                            ' reports.
                            If ExcludeInheritance = True Then
                                If strInherited = BuiltinReports.YES Then
                                    'Do not do anything, if inherited is "YES" and included inheritance is "NO"
                                Else
                                    dtCSVSource.Rows.Add(strFolderPath, strSubFolders, strUserName, strAccessType, strInherited, strTrimmedPermissions, strApplyTo)
                                End If
                            Else
                                dtCSVSource.Rows.Add(strFolderPath, strSubFolders, strUserName, strAccessType, strInherited, strTrimmedPermissions, strApplyTo)
                            End If
                        Next
                    End If
                Else
                    MsgBox("Invalid Exported File." & vbNewLine &
                           "The file must be generated from any one of the following built-in permission reports:" & vbNewLine &
                           "1.List of permissions for folders." & vbNewLine &
                           "2.List of permissions for specific users and groups on folders." & vbNewLine &
                           "3.List of permissions for files." & vbNewLine &
                           "4.List of permissions for specific users and groups on files.", MsgBoxStyle.Critical, mVariables.GStr_MsgCap)
                    ' Rejection happens before any row is added, so dtCSVSource is unchanged.
                    ' Unlike the Catch path, mblnExportFileValid is not cleared here.
                    Setcondition_Active = False
                End If
            Else
                ' Reached when the first field of the first line does not name the auditor,
                ' meaning the file came from somewhere else.
                MsgBox("Invalid Exported File." & vbNewLine & vbNewLine & "The report file generated using NTFS Security Auditor can only be selected for comparison.", MsgBoxStyle.Critical, mVariables.GStr_MsgCap)
                Setcondition_Active = False
            End If

        Catch ex As Exception
            MsgBox("Invalid file content." & vbNewLine &
                   "The file must be generated from any one of the following built-in permission reports:" & vbNewLine &
                   "1.List of permissions for folders." & vbNewLine &
                   "2.List of permissions for specific users and groups on folders." & vbNewLine &
                   "3.List of permissions for files." & vbNewLine &
                   "4.List of permissions for specific users and groups on files.", MsgBoxStyle.Critical, mVariables.GStr_MsgCap)
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "ConvertCSVToDataTable")
            ' Marks the import as failed, which the Catch path alone does.
            mblnExportFileValid = False
            ' Rolls dtCSVSource back to its size before this call, so earlier imports stay intact.
            ' For example, 10 rows before the call plus 4 added before the failure gives 14, which
            ' is trimmed back to 10.
            If lintRowsBefore >= 0 Then
                While dtCSVSource.Rows.Count > lintRowsBefore
                    dtCSVSource.Rows.RemoveAt(dtCSVSource.Rows.Count - 1)
                End While
            End If
        End Try
    End Function
#End Region

End Class
