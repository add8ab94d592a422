' Holds three pieces of state with plain get/set access and no checks: a list of KeyWord items, a
' selected parameter index starting at 0, and a display point. Nothing ties the index to the
' list's length.
Imports System.Collections.Generic
Imports HarplParser.KeyWords
Imports System.Drawing
Namespace MonkeyLanguage
Class OverLoadingProvider

    Private _List As New List(Of KeyWord)
    Public Property List() As List(Of KeyWord)
        Get
            Return _List
        End Get
        Set(ByVal value As List(Of KeyWord))
            _List = value
        End Set
    End Property
    Private _SelectedParameter As Integer = 0
    Public Property SelectedParameter() As Integer
        Get
            Return _SelectedParameter
        End Get
        Set(ByVal value As Integer)
            _SelectedParameter = value
        End Set
    End Property
    Private _DisplayPos As Point
    Public Property DisplayPos() As Point
        Get
            Return _DisplayPos
        End Get
        Set(ByVal value As Point)
            _DisplayPos = value
        End Set
    End Property
End Class
End Namespace
