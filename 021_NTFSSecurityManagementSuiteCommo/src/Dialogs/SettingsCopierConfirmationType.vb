' Lists three ways to handle settings: leave them, copy them or move them; LeaveAsIs is zero, the
' default.
Namespace Dialogs
Public Enum SettingsCopierConfirmationType
    LeaveAsIs
    CopySettings
    MoveSettings
End Enum
End Namespace
