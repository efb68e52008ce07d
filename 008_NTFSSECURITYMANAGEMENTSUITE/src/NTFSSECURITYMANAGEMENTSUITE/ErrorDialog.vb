Namespace NTFSSECURITYMANAGEMENTSUITE
''' <summary>
''' The error of a central access policy collection. The CAP wizards show it on the form's thread
''' (Invoke with a ResultDelegate) when the domain controller refused access.
''' </summary>
Public Class ErrorDialog
    Public Property [Error] As Exception

    Public Function ShowError() As MsgBoxResult
        Return MsgBox([Error].Message & vbCrLf & vbCrLf & "The central access policies could not be read with the current account.", MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, GStr_MsgCap)
    End Function
End Class

''' <summary>A call run through Control.Invoke that hands back its result.</summary>
Public Delegate Function ResultDelegate(Of T)() As T
End Namespace
