Imports System.Collections.ObjectModel

Partial Friend NotInheritable Class CalFileWriter

#Region " Methods "

    ''' <summary>   The builder of the object, written as ObjToCALCode writes it.   </summary>
    Private ReadOnly Property CodeBuilder As Conversion.CodeBuilder
        Get
            ' Each read makes a new CodeBuilder over the same mBuilder, so text written through
            ' any of them and through mBuilder directly goes into one buffer in call order.
            Return New Conversion.CodeBuilder With {.Code = Me.mBuilder}
        End Get
    End Property

    Private Sub AddObjectHeader(obj As CALObject.Obj)
        Conversion.ObjToCALCode.AddObjectHeader(Me.CodeBuilder, obj)
    End Sub

    ''' <summary>   The object properties, the properties, then each section with its elements.   </summary>
    Private Sub AddObjectProperties(obj As CALObject.Obj)
        Conversion.ObjToCALCode.AddObjectProperties(Me.CodeBuilder, obj)
        For Each section As CALObject.Sections.SectionBase In obj.Sections
            ' StartPos is set to 2 before AddSection so the section's own output lines up with the
            ' two-space indent of the key and braces written around it here.
            section.StartPos = 2
            Me.mBuilder.AppendLine("  " & section.SectionDefinition.Key)
            Me.mBuilder.AppendLine("  {")
            Me.AddSection(section)
            Me.mBuilder.AppendLine("  }")
        Next
    End Sub

    Private Sub AddVariables(variables As Collection(Of CALObject.Variables.Variable))
        Conversion.ObjToCALCode.AddVariables(Me.CodeBuilder, variables)
    End Sub

    Private Sub AddProcedures(obj As CALObject.Obj)
        Conversion.ObjToCALCode.AddProcedures(Me.CodeBuilder, obj)
    End Sub

    Private Sub AddElements(section As CALObject.Elements.IElementContainer)
        For Each element As CALObject.Elements.IElement In section.Elements
            ' Every element starts on its own line, indented four spaces, one level deeper than
            ' the section braces.
            Me.mBuilder.Append(Space(4))
            ' The container must also be an ISection, or the DirectCast throws an
            ' InvalidCastException.
            Conversion.ObjToCALCode.AddElement(Me.CodeBuilder, DirectCast(section, CALObject.Sections.ISection), element)
            Me.mBuilder.AppendLine()
        Next
    End Sub

#End Region

End Class
