Namespace Channel.BaseClasses
    ''' <summary>
    ''' Abstract Base Class which
    ''' serves as the foundation for the install utility classes
    ''' </summary>
    ''' <remarks></remarks>
    Public MustInherit Class NTFSInstallUtility
        Implements INTFSInstallUtility

        ''' <summary>
        ''' Install takes an absolute MSI package path, and UnInstall and Repair take a product
        ''' code. Each returns a Boolean, and ErrorMessage is read-only.
        ''' </summary>
        Public MustOverride Function Install(ByVal MsiPackageAbsPath As String) As Boolean Implements INTFSInstallUtility.Install
        Public MustOverride Function UnInstall(ByVal ProductCode As String) As Boolean Implements INTFSInstallUtility.UnInstall
        Public MustOverride Function Repair(ByVal ProductCode As String) As Boolean Implements INTFSInstallUtility.Repair
        Public MustOverride ReadOnly Property ErrorMessage As String Implements INTFSInstallUtility.ErrorMessage

    End Class
End Namespace
