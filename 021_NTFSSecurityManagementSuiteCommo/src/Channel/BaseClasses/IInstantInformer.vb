
' Declares a contract that raises an event carrying CustomActionDenoterArgs, and an installer
' contract that installs by package path and uninstalls or repairs by product code.
Namespace Channel.BaseClasses
Public Interface IInstantInformer

    Event Information_Rogered(Sender As Object, Message As CustomActionDenoterArgs)

End Interface

Public Interface INTFSInstallUtility
    Function Install(MsiPackageAbsPath As String) As Boolean
    Function UnInstall(ProductCode As String) As Boolean
    Function Repair(ProductCode As String) As Boolean

    ReadOnly Property ErrorMessage As String

End Interface

End Namespace
