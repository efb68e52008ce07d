' Declares numeric-only input restriction and a write-only zero-restriction flag.
Namespace Forms.Input
Friend Interface IRestrictableInput
    Sub RestrictNonNumberedInput()
    WriteOnly Property IsRestrictZero() As Boolean
End Interface
End Namespace
