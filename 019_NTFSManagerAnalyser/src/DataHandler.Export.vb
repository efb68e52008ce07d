' Writes the report grid to a file as CSV, HTML, XML or an Access MDB, in three steps that callers
' must run in order. OpenExport creates the file and writes its header, or for MDB creates the
' database and an empty table whose columns mirror the grid's header row, and closes the file
' again. Export records whether the grid has data rows and hands off to the row writer for the
' format. CloseExport reopens the text formats in Append mode to add the footer, then clears the
' shared gridHasRows flag.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Imports VB = Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Imports System

Partial Public Class DataHandler
    ''' <summary>
    ''' Keeps its value across calls, so the True set by Export stays until a successful CloseExport
    ''' resets it.
    ''' </summary>
    Private gridHasRows As Boolean
    Private r As String

    ''' <summary>
    ''' Writes the header for the current format. A format that matches no case leaves lblnOpen at
    ''' its default and returns False, while Export sends the same value to HTML.
    ''' </summary>
    Public Function OpenExport() As Boolean
        Dim lblnOpen As Boolean
        Dim lstrFilePath As String
        lstrFilePath = Gstr_ExportPath & "\" & GStr_FileName & "." & Gstr_ExportFormat

        r = ""
        Select Case Gstr_ExportFormat
            Case "CSV"
                lblnOpen = OpenText()
            Case "HTML"
                lblnOpen = OpenHTML()
            Case "MDB"
                lblnOpen = CreateMDBStruct()
            Case "XML"
                lblnOpen = OpenXML()
        End Select

        OpenExport = lblnOpen
    End Function

    ''' <summary>
    ''' Reopens the file in Append mode so the footer follows the rows. MDB needs no footer. On an
    ''' error the function returns False and gridHasRows keeps its value.
    ''' </summary>
    Public Function CloseExport() As Boolean
        On Error GoTo ErrHandler
        Dim lshtfileid As Short
        Dim lstrFilePath As String
        lstrFilePath = Gstr_ExportPath & "\" & GStr_FileName & "." & Gstr_ExportFormat
        Select Case Gstr_ExportFormat
            Case "HTML"
                ' FreeFile gives an unused handle number, and Append keeps the header and rows
                ' already written by earlier calls.
                lshtfileid = FreeFile()
                FileOpen(lshtfileid, lstrFilePath, OpenMode.Append, OpenAccess.Default)
                If gridHasRows Then
                    PrintLine(lshtfileid, "   <br><br><font style='width:98%;background-color:#ffeee0;text-align:center'>End of report</font>")
                Else
                    PrintLine(lshtfileid, "   <br/><br/><Font Color='Red'>Error in collecting data for all selected items.</Font>")
                End If
                PrintLine(lshtfileid, "   </BODY>")
                PrintLine(lshtfileid, "</HTML>")
                FileClose(lshtfileid)
            Case "XML"
                lshtfileid = FreeFile()
                FileOpen(lshtfileid, lstrFilePath, OpenMode.Append, OpenAccess.Default)
                If Not gridHasRows Then
                    PrintLine(lshtfileid, "Error in collecting data for all selected items.")
                End If
                ' Closes the root element that OpenXML left open.
                PrintLine(lshtfileid, "</ARKWE>")
                FileClose(lshtfileid)
            Case "CSV"
                lshtfileid = FreeFile()
                FileOpen(lshtfileid, lstrFilePath, OpenMode.Append, OpenAccess.Default)
                If Not gridHasRows Then
                    PrintLine(lshtfileid, "Error in collecting data for all selected items.")
                End If
                FileClose(lshtfileid)

            Case "MDB"
        End Select

        CloseExport = True
        gridHasRows = False
        Exit Function


ErrHandler:
        ' lshtfileid stays 0 until FreeFile has run, so this closes a handle only if one was
        ' actually obtained.
        If lshtfileid <> 0 Then FileClose(lshtfileid)
        Exit Function

    End Function
    Private Function CreateMDBStruct() As Boolean
        On Error GoTo ErrHandler1
        Dim lintCols As Short
        Dim lstrFilePath As String
        Dim lstr_SelectedColumns As String
        Dim lcnt As Short
        Dim lintRec As Short
        Dim lStr_Query As String
        Dim LobjDB As Object = Nothing
        ' Starts as success. Each failure path below sets False before it leaves.
        CreateMDBStruct = True
        lstrFilePath = Gstr_ExportPath & "\" & GStr_FileName & "." & Gstr_ExportFormat
        ' With these attribute flags Dir also finds read-only, hidden and system files, so any
        ' existing file at the path makes the function return False and is never overwritten.
        If Len(Dir(lstrFilePath, vbReadOnly Or vbHidden Or vbSystem)) Then
            CreateMDBStruct = False
            Exit Function
        Else
            If Not CreateMDB(lstrFilePath) Then
                CreateMDBStruct = False
                Exit Function
            End If
        End If

        ' Checks again that CreateMDB really left a file at the path before a table is added to
        ' it.
        If Len(Dir(lstrFilePath, vbReadOnly Or vbHidden Or vbSystem)) Then
            ' The table name comes from the resource kind. Registry tables are named after the
            ' domain, or the host when no domain is set.
            If GStr_Resource = "Registrys" Then
                lstr_SelectedColumns = "Registry-"
                If Len(GStr_Domain) Then
                    lstr_SelectedColumns = lstr_SelectedColumns & GStr_Domain
                Else
                    lstr_SelectedColumns = lstr_SelectedColumns & GStr_Host
                End If
            ElseIf GStr_Resource = "SystemInfos" Then
                ' Keeps the text after the first dash, so a tab "Tab-CPU" gives "System Info-CPU".
                ' With no dash InStr returns 0 and Mid keeps the whole tab text.
                lstr_SelectedColumns = "System Info-" & Mid(GStr_Tab, InStr(GStr_Tab, "-") + 1)
            ElseIf GStr_Resource = "NetworkConfigurations" Then
                lstr_SelectedColumns = "Network Configuration-" & Mid(GStr_Tab, InStr(GStr_Tab, "-") + 1)
            Else
                lstr_SelectedColumns = GStr_Tab
            End If
            If GStr_Resource = "Reports" Then
                If InStr(GStr_Tab, "(") Then
                    ' Cuts the text before the bracket and the character just before it. For
                    ' "Audit (3)" the "(" is at 7, so the first 5 characters give "Audit".
                    lstr_SelectedColumns = Mid(GStr_Tab, 1, InStr(GStr_Tab, "(") - 2)
                End If
            End If

            ' Removes "]" so the name cannot end the bracketed identifier early. The next line
            ' then strips dots from the table part, which is all the query holds so far.
            lStr_Query = "Create Table [tbl" & Replace(lstr_SelectedColumns, "]", "") & "] ("
            lStr_Query = Replace(lStr_Query, ".", "")
            '* Common Datas

            If Not (GStr_Resource = "Reports") And Not (GStr_Resource = "Registrys") Then
                ' Adds a leading domain or host column for every resource except Reports and
                ' Registrys. CSV does the same in OpenText.
                lStr_Query = lStr_Query & "[" & IIf(Not Len(GStr_Domain) = 0, "Domain Name", "Host Name") & "]"
                lStr_Query = lStr_Query & " TEXT(255), "
            End If
            ' Column 0 of the grid is skipped and row 0 supplies the headers. Columns with a blank
            ' header get no field.
            For lintRec = 1 To GFrm.grd1.Cols - 1
                If Not mGlob.ISEmpty(Trim(GFrm.grd1.get_TextMatrix(0, lintRec))) = True Then
                    lStr_Query = lStr_Query & "[" & Replace(GFrm.grd1.get_TextMatrix(0, lintRec), "]", "") & "]"
                    lStr_Query = lStr_Query & " TEXT(255), "
                End If
            Next
            ' Drops the trailing ", " and closes the list, so "([Host Name] TEXT(255), [Path]
            ' TEXT(255), " becomes "([Host Name] TEXT(255), [Path] TEXT(255))".
            lStr_Query = Left(lStr_Query, Len(lStr_Query) - 2) & ")"

            LobjDB = CreateObject("ADODB.Connection")
            LobjDB.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & lstrFilePath)
            ' A nonzero State means the connection opened, so the CREATE TABLE runs only on an
            ' open connection.
            If LobjDB.State Then
                LobjDB.execute(lStr_Query, , &H80S)
            End If
        End If


' The normal path also falls through to this label, so the connection is closed after success as
' well as after an error.
ErrHandler:
        If Not LobjDB Is Nothing AndAlso LobjDB.State Then

            LobjDB.Close()
        End If
        LobjDB = Nothing
        Exit Function
ErrHandler1:

        ' Marks the failure, then Resume jumps to the shared cleanup so an open connection is
        ' still closed.
        CreateMDBStruct = False
        Resume ErrHandler

    End Function

    Private Function OpenText() As Boolean
        On Error GoTo ErrHandler
        Dim shttextfileid As Short
        Dim lstrFilePath As String
        Dim lintRows As Short
        Dim lintCols As Short

        OpenText = True
        shttextfileid = FreeFile()
        lstrFilePath = Gstr_ExportPath & "\" & GStr_FileName & "." & Gstr_ExportFormat
        If Not (Len(Dir(lstrFilePath, vbReadOnly Or vbHidden Or vbSystem)) = 0) Then
            Exit Function
        Else
            FileOpen(shttextfileid, lstrFilePath, OpenMode.Output)
        End If
        ' The first line holds the quoted tab name, the title and the time, each followed by a
        ' comma, and a blank line follows it.
        Print(shttextfileid, DoubleQuotes(DisplayTab) & ",")
        Print(shttextfileid, "Pelvera NTFS Security Management Suite" & Space(1) & "v2.4" & ",")
        PrintLine(shttextfileid, Now & ",")
        PrintLine(shttextfileid, "")


        If Not (GStr_Resource = "Reports") And Not (GStr_Resource = "Registrys") Then
            Print(shttextfileid, IIf(Not Len(GStr_Domain) = 0, "Domain Name", "Host Name") & ",")
        End If
        ' Writes every header cell from column 1 on, blank ones included, each with a trailing
        ' comma.
        For lintRows = 1 To (GFrm.grd1.Cols - 1)
            Print(shttextfileid, GFrm.grd1.Get_TextMatrix(0, lintRows) & ",")
        Next
        PrintLine(shttextfileid, "")
        FileClose(shttextfileid)
        Exit Function

ErrHandler:
        If shttextfileid <> 0 Then FileClose(shttextfileid)
        OpenText = False

    End Function

    Private Function OpenHTML() As Boolean
        On Error GoTo ErrHandler
        Dim shttextfileid As Short
        Dim lstrFilePath As String
        Dim lintRows As Short
        Dim lintCols As Short

        OpenHTML = True
        shttextfileid = FreeFile()
        lstrFilePath = Gstr_ExportPath & "\" & GStr_FileName & "." & Gstr_ExportFormat

        ' Output mode creates the file or truncates an existing one, so an earlier report at the
        ' same path is replaced.
        FileOpen(shttextfileid, lstrFilePath, OpenMode.Output)
        PrintLine(shttextfileid, "<HTML>")
        PrintLine(shttextfileid, "   <HEAD>")
        PrintLine(shttextfileid, "       <TITLE>" & "Pelvera NTFS Security Management Suite" & Space(1) & "v2.4" & "</TITLE>")
        PrintLine(shttextfileid, "   </HEAD>")
        PrintLine(shttextfileid, "   <BODY>")

        PrintLine(shttextfileid, "           <Table Width=100%>")
        PrintLine(shttextfileid, "               <Tr>")
        PrintLine(shttextfileid, "                   <Td>" & "Pelvera NTFS Security Management Suite" & Space(1) & "v2.4" & "</Td>")
        PrintLine(shttextfileid, "                   <Td align=right>" & Now & "</Td>")
        PrintLine(shttextfileid, "               </Tr>")
        PrintLine(shttextfileid, "               <Tr>")
        PrintLine(shttextfileid, "                   <Td colspan=2><Hr Size=1></Td>")
        PrintLine(shttextfileid, "               </Tr>")
        PrintLine(shttextfileid, "               <Tr>")
        ' Print writes without a line break, so the tab name and the closing tags land on the same
        ' line as the cell's opening tag.
        Print(shttextfileid, "                   <Td colspan=2 align=center><B>")
        Print(shttextfileid, DisplayTab & " </B></Td>")
        PrintLine(shttextfileid, "               </Tr>")
        PrintLine(shttextfileid, "           </Table>")
        PrintLine(shttextfileid, "           <HR size=1 width=100% color=red>")
        ' The file is closed here. The row writer and CloseExport reopen it by path to add content
        ' after the header.
        FileClose(shttextfileid)
        Exit Function

ErrHandler:
        If shttextfileid <> 0 Then FileClose(shttextfileid)
        OpenHTML = False

    End Function


    Private Function OpenXML() As Boolean
        On Error GoTo ErrHandler
        Dim shttextfileid As Short
        Dim lstrFilePath As String
        Dim lstrReportName As String
        Dim lintRows As Short
        Dim lintCols As Short

        OpenXML = True
        shttextfileid = FreeFile()
        lstrFilePath = Gstr_ExportPath & "\" & GStr_FileName & "." & Gstr_ExportFormat

        FileOpen(shttextfileid, lstrFilePath, OpenMode.Output)
        lstrReportName = DisplayTab
        ' Spaces and backslashes become underscores and & is escaped for the attribute, so "Share
        ' Perms\Root & Sub" becomes "Share_Perms_Root_&amp;_Sub".
        lstrReportName = Replace(lstrReportName, " ", "_")
        lstrReportName = Replace(lstrReportName, "\", "_")
        lstrReportName = Replace(lstrReportName, "&", "&amp;")
        PrintLine(shttextfileid, "<?xml version='1.0'?>")
        ' The root element is left open here. CloseExport later writes its closing tag.
        PrintLine(shttextfileid, "<ARKWE Version=" & mGlob.Quotes("2.4") & " ReportDate=" & mGlob.Quotes(Now) & " ReportName=" & mGlob.Quotes(lstrReportName) & ">")
        FileClose(shttextfileid)

        Exit Function
ErrHandler:
        If shttextfileid <> 0 Then FileClose(shttextfileid)
        OpenXML = False

    End Function

    Public Function Export(ByVal ABlnFullVersion As Boolean) As Boolean
        Dim lblnExportStatus As Boolean

        ' gridHasRows marks that the grid has at least one data row below the header. CloseExport reads it
        ' to choose between the end-of-report line and the error note, then clears it.
        If GFrm.grd1.Rows > 1 Then
            gridHasRows = True
        End If
        ' Any format other than CSV, MDB or XML is exported as HTML.
        Select Case Gstr_ExportFormat
            Case "CSV"
                lblnExportStatus = F_ExportInCsvFile(ABlnFullVersion)
            Case "MDB"
                lblnExportStatus = ExportAsADO(ABlnFullVersion)
            Case "XML"
                lblnExportStatus = F_ExportInXmlFile(ABlnFullVersion)
            Case Else
                lblnExportStatus = ExportAsHTML(ABlnFullVersion)
        End Select

        Export = lblnExportStatus
    End Function


End Class
