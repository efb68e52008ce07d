Imports System.IO
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.Text


Partial Public Class BuiltinReports


End Class
