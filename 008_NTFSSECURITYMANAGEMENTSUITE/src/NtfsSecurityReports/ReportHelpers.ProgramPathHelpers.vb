' Helpers for report forms that build paths under the application's startup folder, substitute
' defaults for database nulls, and show or hide a form's tree view while moving its results panel.
Namespace NtfsSecurityReports
Partial Module ReportHelpers
    Public Function ProgramFilePath(ByRef AStr_FileName As String, Optional ByVal IncludeBackSlash As Boolean = True) As String
        If IncludeBackSlash Then
            ' With startup folder "C:\App" and name "a.ini", this gives "C:\App\a.ini"; if the
            ' folder already ends in "\" no separator is added.
            Return Application.StartupPath & IIf(Strings.Right(Application.StartupPath, 1) <> "\", "\", "") & AStr_FileName
        Else
            Return Application.StartupPath & AStr_FileName
        End If

    End Function
    Public Function ValueOrDefault(ByVal AData As Object, Optional ByRef AStr_Default As String = "") As Object
        ' Only DBNull is replaced; Nothing passes through unchanged.
        If IsDBNull(AData) Then
            Return AStr_Default
        Else
            Return AData
        End If
    End Function
    Public Sub SetTreeVisible(ByRef AFrm As Object, ByRef Visibility As Boolean)
        With AFrm
            .tvwEnterprise.Enabled = Visibility
            .tvwEnterprise.Visible = Visibility
            If (Not Visibility) Then
                ' The panel's old position is saved before moving it to 0, so showing the tree can
                ' restore it.
                .GSin_OldPannelPosition = .PannelRes.Left
                .PannelRes.Left = 0
            Else
                .PannelRes.Left = .GSin_OldPannelPosition
            End If
            ' SetWidth receives the panel's final left position, either 0 or the restored value.
            SetWidth(AFrm, .PannelRes.Left)
        End With
    End Sub

End Module
End Namespace
