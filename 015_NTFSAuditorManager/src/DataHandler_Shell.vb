Imports NTFSSecurityManagementSuiteCommon

Partial Public Class DataHandler

    ''' <summary>The report tab name as the main window's status line shows it.</summary>
    Public ReadOnly Property DisplayTab() As Object
        Get
            Return GStr_Tab
        End Get
    End Property

    ''' <summary>The export categories of the report tree: domains or shares and resources.</summary>
    Public ReadOnly Property ExportPlusCategories(ByVal blnForDomain As Boolean) As String()
        Get
            If blnForDomain Then Return New String() {"Domains"}
            Return New String() {"Shares and Resources"}
        End Get
    End Property

    ''' <summary>Takes over the form, grid and report context of another handler.</summary>
    Public Sub Copy(ByRef SrcObj As DataHandler)
        GFrm = SrcObj.GFrm
        GGrid = SrcObj.GGrid
        GStr_Domain = SrcObj.GStr_Domain
        GStr_Host = SrcObj.GStr_Host
        GStr_Interactive = SrcObj.GStr_Interactive
        GStr_Resource = SrcObj.GStr_Resource
        GStr_Tab = SrcObj.GStr_Tab
        GStr_Path = SrcObj.GStr_Path
    End Sub

    ''' <summary>The operating system of a server, read through ARKInfo.</summary>
    Public Function GetOs(ByVal Astr_ServerName As String) As String
        Dim Acre_ArkInfo As Object = CreateObject("NTFSSecSuiteSupport.ARKInfo")
        Acre_ArkInfo.ErrorLogFileName = GStr_Path & "PelveraNTFSSecurityManagementSuiteErrorLog.Log"
        GetOs = Acre_ArkInfo.GetOs(Astr_ServerName)
    End Function

End Class
