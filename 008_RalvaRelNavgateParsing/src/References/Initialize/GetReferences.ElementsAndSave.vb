Imports RalvaRel.Navgate.Parsing.CALObject.Elements

Namespace References.Initialize
Partial Public NotInheritable Class GetReferences

    ''' <summary>
    ''' Processes every element of the section.
    ''' </summary>
    Private Sub AddElements(section As IElementContainer)
        If section.Elements Is Nothing Then Exit Sub
        For Each element As IElement In section.Elements
            Me.ProcessElement(element)
        Next
    End Sub

    ''' <summary>
    ''' Adds a reference to the object, once: a reference with the same type, number and name is
    ''' not added again.
    ''' </summary>
    Private Sub SaveReference(objectType As Integer, objectNo As Integer, name As String)
        For Each existing As Reference In Me.References
            If existing.ObjectType = objectType AndAlso existing.ObjectNo = objectNo AndAlso existing.ObjectName = name Then
                Exit Sub
            End If
        Next
        Dim ref As New Reference
        ref.ObjectType = objectType
        ref.ObjectNo = objectNo
        ref.ObjectName = name
        Me.References.Add(ref)
    End Sub

End Class
End Namespace
