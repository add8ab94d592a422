''' <summary>
''' Image positions for autolist entries, counting up from Module at 0 by one per member.
''' </summary>
Public Enum AutolistImageIndex
    [Module] = 0
    [Class]
    [Const]
    [Function]
    Method
    [Field]
    Local
    [Global]
    [Interface]
    [Property]
    Mark
End Enum
