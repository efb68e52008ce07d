Namespace NTFSSECURITYMANAGEMENTSUITE
    ''' <summary>
    ''' The evaluation component the start-up creates before anything else; the application ends
    ''' when it cannot be created. The evaluation itself is decided by CheckEval (common library),
    ''' which the start-up calls next.
    ''' </summary>
    Public Class clsStartup
    End Class
End Namespace
