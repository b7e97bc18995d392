''' <summary>
''' A property whose value gives a form by number, the number written after the name of the form
''' object type.
''' </summary>
Friend NotInheritable Class FormNoProperty
    Inherits RalvaRel.Navgate.Parsing.CALObject.Properties.PropertyBase

    Private _formNo As Integer

    Friend Property FormNo() As Integer
        Get
            Return _formNo
        End Get
        Set(ByVal value As Integer)
            _formNo = value
        End Set
    End Property

    Friend Overrides Sub ParseText()
        Dim value As String = Trim(Text)
        Dim definition As CALObject.ObjectDefinition = CALObject.ObjectType.GetById(CALObject.ObjectType.Form)
        _formNo = 0
        If definition IsNot Nothing AndAlso value.StartsWith(definition.Name, StringComparison.OrdinalIgnoreCase) Then
            value = Mid(value, Len(definition.Name) + 1)
        End If
        Integer.TryParse(Trim(value), _formNo)
    End Sub

End Class
