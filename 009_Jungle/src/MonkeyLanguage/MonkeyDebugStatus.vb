Namespace MonkeyLanguage
Public Enum MonkeyDebugStatus
    Idle = 0
    PartialDump = 1
End Enum
End Namespace
