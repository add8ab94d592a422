Namespace MonkeyLanguage
Public Enum MonkeyDebugStatus
    Idle = 0
    PartialDump = 1
    ' Out of a dump: the program's lines are read as output.
    Running = Idle
End Enum
End Namespace
