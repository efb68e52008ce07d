Namespace NTFSSECURITYMANAGEMENTSUITE
''' <summary>
''' Orders folder paths by their creation time, oldest first, so the last one is the latest
''' export folder.
''' </summary>
Public Class CompareFolderDates
    Implements IComparer

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Return Date.Compare(System.IO.Directory.GetCreationTime(CStr(x)), System.IO.Directory.GetCreationTime(CStr(y)))
    End Function
End Class
End Namespace
