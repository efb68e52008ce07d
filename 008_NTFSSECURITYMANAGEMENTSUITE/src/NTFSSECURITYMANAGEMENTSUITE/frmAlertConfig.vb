' Declares frmAlertConfig as a class with no members, fields or logic.
Namespace NTFSSECURITYMANAGEMENTSUITE
Public Class frmAlertConfig

End Class
End Namespace
