Imports System.IO
Imports System.Text.RegularExpressions

''' <summary>What frmEnumeration shows for a domain connection being added (OperationMode 0) or edited (1).</summary>
Public Class ConnectionSelInfo
    Public Property OperationMode As Integer
    Public Property SelectDomain As Boolean
    Public Property EnterDomainName As Boolean
    Public Property DomainName As String = String.Empty
    Public Property Connect As Boolean
    Public Property StoreApplet As Boolean
    Public Property UserName As String = String.Empty
End Class

''' <summary>What frmForestEnumeration shows for a forest connection being added (OperationMode 0) or edited (1).</summary>
Public Class ForestConnectSelInfo
    Public Property OperationMode As Integer
    Public Property DCName As String = String.Empty
    Public Property Connect As Boolean
    Public Property StoreApplet As Boolean
    Public Property UserName As String = String.Empty
End Class

''' <summary>One access entry of a share, as the share-permission jobs collect and log it.</summary>
Public Class ACE_Information
    Public Property ServerName As String
    Public Property DomainName As String
    Public Property SharePath As String
    Public Property ShareName As String
    Public Property ShareLocalPath As String
    Public Property UserName As String
    Public Property SID As String
    Public Property Permission As String
    Public Property AllowORDeny As Boolean
    Public Property Maximumusers As Integer
    Public Property ConnectAsUserName As String
End Class

Public Class PermissionManagerinfo

    Public Structure ShareType
        Dim Name As String
        Dim Path As String
        Dim Type As Integer
        Dim Remark As String
    End Structure

    ''' <summary>The shares of the computer being enumerated (mGlob.shareEnum); ShareCount counts disk shares (type 0).</summary>
    Public Structure ShareCollection
        Public Shares() As ShareType
        Public ShareCount As Integer

        Public Sub Clear()
            Shares = Nothing
        End Sub

        Public Sub Add(Name As String, Path As String, Type As Integer, Remark As String)
            If Shares Is Nothing Then
                ReDim Shares(0)
            Else
                ReDim Preserve Shares(Shares.Length)
            End If
            Shares(Shares.Length - 1).Name = Name
            Shares(Shares.Length - 1).Path = Path
            Shares(Shares.Length - 1).Type = Type
            Shares(Shares.Length - 1).Remark = Remark
            If Type = 0 Then ShareCount = ShareCount + 1
        End Sub
    End Structure

End Class

''' <summary>The task's log streams (task info, task status, validation info) and its start and end times.</summary>
Public Class ValidatorStreamInfo
    Public Property OpenStream As StreamWriter
    Public Property OpenTaskUpdaterStream As StreamWriter
    Public Property OpenValidatorStream As StreamWriter
    Public Property TaskStartTime As String
    Public Property TaskEndTime As String

    ''' <summary>The time between TaskStartTime and TaskEndTime (or now, while the task runs), as hh:mm:ss.</summary>
    Public Function GetTotalTimeElapsed() As String
        Dim dtStart, dtEnd As Date
        If Not Date.TryParse(TaskStartTime, dtStart) Then Return String.Empty
        If Not Date.TryParse(TaskEndTime, dtEnd) Then dtEnd = Date.Now
        Return (dtEnd - dtStart).ToString("hh\:mm\:ss")
    End Function
End Class

Public Class RegexUtilities
    Public Function IsValidEmail(ByVal strIn As String) As Boolean
        If String.IsNullOrEmpty(strIn) Then Return False
        Return Regex.IsMatch(strIn, "^[^@\s]+@[^@\s]+\.[^@\s]+$")
    End Function
End Class
