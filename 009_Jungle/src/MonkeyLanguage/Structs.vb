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
    Null
    ' Other names of Module: a source file is the root keyword of its module tree.
    File = [Module]
    Root = [Module]
End Enum
Public Delegate Function TextMapper(Of T, R)(ByVal Text As T) As R
Public Delegate Function ResultProvider(Of R)() As R
Public Delegate Sub KeywordItemHandler(Of K, I)(ByVal Keyword As K, ByVal Item As I)
Public Interface IFastSerializable
    Sub WriteToStream(ByVal wStream As IO.Stream)
    Sub ReadNewKWFromStream(ByVal rStream As IO.Stream)

End Interface
End Namespace
