#Region " Namespace Imports "



#End Region

Namespace MonkeyLanguage
End Namespace
