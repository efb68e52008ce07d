Partial Public Module mGlob

    ''' <summary>What an ACE's trustee is: a user, a group or a well-known SID.</summary>
    Public Enum ObjectType
        User = 0
        Group = 1
        WellKnownSid = 2
    End Enum

End Module
