Namespace NTFSSECURITYMANAGEMENTSUITE
''' <summary>Orders export folders by the time they were made, oldest first.</summary>
Public Class CompareFolderDates
    Implements IComparer

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Return Date.Compare(System.IO.Directory.GetCreationTime(CStr(x)), System.IO.Directory.GetCreationTime(CStr(y)))
    End Function
End Class
End Namespace
