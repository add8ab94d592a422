Namespace MonkeyLanguage
Public Enum eKeywordType
    [Module]
    [Class]
    Field
    [Function]
    Method
    Local
    [Global]
    [Const]
    Parameter
    Framework
    LocalScope
    ResWord
    [Interface]
    InheritanceChainNode
End Enum
Public Interface IFastSerializable
    Sub WriteToStream(ByVal wStream As IO.Stream)
    Sub ReadNewKWFromStream(ByVal rStream As IO.Stream)

End Interface
End Namespace
