Imports NTFSSecurityManagementSuiteCommon

''' <summary>
''' One share, or one ACE of a share, as the share collection stores it (lstShareACEInformation):
''' the common ACE_Information plus the share's type and comment.
''' </summary>
Public Class ACE_ShareInformation
    Inherits ACE_Information

    Public Property ShareType As String
    Public Property Comments As String
End Class
