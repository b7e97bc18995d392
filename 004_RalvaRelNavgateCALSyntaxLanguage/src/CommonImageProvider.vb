Imports ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt.Implementation
Imports RalvaRel.Navgate.Parsing.References.Entities

''' <summary>
''' The IntelliPrompt image for each kind of entity.
''' </summary>
Friend NotInheritable Class CommonImageProvider

    ''' <summary>
    ''' The image is chosen only by the entity's kind. The public and private pairs separate global
    ''' from local: GlobalProcedure gets MethodPublic and LocalProcedure gets MethodPrivate, while
    ''' GlobalVariable gets FieldPublic and LocalVariable gets FieldPrivate.
    ''' </summary>
    Public Shared Function EntityImage(ByVal entity As IEntity) As CommonImage
        Select Case entity.EntityType
            Case EntityType.Object, EntityType.SystemGroup, EntityType.Control
                Return CommonImage.ClassPublic
            Case EntityType.Trigger, EntityType.Event
                Return CommonImage.EventPublic
            Case EntityType.Key, EntityType.DataItem
                Return CommonImage.StructurePublic
            Case EntityType.Field, EntityType.GlobalVariable
                Return CommonImage.FieldPublic
            Case EntityType.LocalVariable, EntityType.Parameter, EntityType.ExitValue
                Return CommonImage.FieldPrivate
            Case EntityType.GlobalProcedure, EntityType.MemberFunction, EntityType.SystemFunction
                Return CommonImage.MethodPublic
            Case EntityType.LocalProcedure
                Return CommonImage.MethodPrivate
            Case EntityType.Property
                Return CommonImage.PropertyPublic
            Case EntityType.GlobalOption
                Return CommonImage.EnumerationItemPublic
            ' Any EntityType value not listed above, whatever it is, is shown with the Keyword
            ' image, so a new kind needs a case here to get its own image.
            Case Else
                Return CommonImage.Keyword
        End Select
    End Function

End Class
