' Round-trips a type description through a binary stream. It writes three optional KeyWord
' references, each behind a presence flag, then a count and that many nested DataKind records,
' recursively. The stream carries no field tags, so ReadNewKWFromStream must read fields in
' exactly the order WriteToStream writes them.
Imports System.IO
Namespace MonkeyLanguage 
<Serializable>
Public Class DataKind
    Implements IFastSerializable

    Public Property DataKindTemplate As KeyWord
    Public Property GenericsDocument As KeyWord
    Public Property SemantedMembers As KeyWord

    Public Property InstanceGenerics As List(Of DataKind)

    Sub ReadNewKWFromStream(ByVal rStream As IO.Stream) Implements IFastSerializable.ReadNewKWFromStream
        Dim br = New BinaryReader(rStream)
        Dim kwGetter = Function() As KeyWord
                           ' The flag written by kwSetter says whether a KeyWord record follows;
                           ' False returns Nothing without reading any further.
                           If br.ReadBoolean Then
                               Return KeyWord.ReadKWFromStream(rStream)
                           Else
                               Return Nothing
                           End If
                       End Function
        Me.DataKindTemplate = kwGetter()
        Me.GenericsDocument = kwGetter()
        Me.SemantedMembers = kwGetter()
        ' A count of -1 leaves InstanceGenerics as it is, while 0 makes sure a list exists.
        Dim genericsCount = br.ReadInt32
        If genericsCount >= 0 Then
            ' An existing list is kept, so the items read here are added after any items it
            ' already holds.
            If Me.InstanceGenerics Is Nothing Then
                Me.InstanceGenerics = New List(Of DataKind)()
            End If

            For i = 0 To genericsCount - 1
                Dim dkInst As DataKind = New DataKind()
                dkInst.ReadNewKWFromStream(rStream)

                Me.InstanceGenerics.Add(dkInst)
            Next
        End If
    End Sub

    Sub WriteToStream(ByVal wStream As IO.Stream) Implements IFastSerializable.WriteToStream
        Dim bw = New BinaryWriter(wStream)
        Dim kwSetter = Sub(ByVal kw As KeyWord)
                           If kw IsNot Nothing Then
                               bw.Write(True)
                               kw.WriteToStream(wStream)
                           Else
                               bw.Write(False)
                           End If
                       End Sub
        kwSetter(Me.DataKindTemplate)
        kwSetter(Me.GenericsDocument)
        kwSetter(Me.SemantedMembers)
        ' Writing -1 instead of 0 lets the reader tell a missing list apart from an empty one.
        If Me.InstanceGenerics Is Nothing Then
            bw.Write(-1)
        Else
            bw.Write(Me.InstanceGenerics.Count)
            For Each dk In Me.InstanceGenerics
                dk.WriteToStream(wStream)
            Next
        End If
    End Sub

End Class

End Namespace
