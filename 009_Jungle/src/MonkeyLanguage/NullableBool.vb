Imports Jungle.MonkeyLanguage
Imports JungleCore
Namespace MonkeyLanguage
''' <summary>
''' Three-state flag: False is 0, True is 1, and Null is 2 for a value that is neither.
''' </summary>
Friend Enum NullableBool
    [False] = 0
    [True] = 1
    Null = 2
End Enum
End Namespace
