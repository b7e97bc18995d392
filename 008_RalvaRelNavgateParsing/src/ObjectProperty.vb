''' <summary>
''' A property whose value names an object: the name of an object type followed by the object
''' number.
''' </summary>
Friend NotInheritable Class ObjectProperty
    Inherits RalvaRel.Navgate.Parsing.CALObject.Properties.PropertyBase

    ''' <summary>
    ''' Object type id read from the value by ParseText and written back as a name by RebuildText; 0
    ''' when the value has no space or its type name is not found.
    ''' </summary>
    Private _objectType As Integer
    Private _objectNo As Integer

    Friend Property ObjectType() As Integer
        Get
            Return _objectType
        End Get
        Set(ByVal value As Integer)
            _objectType = value
        End Set
    End Property

    Friend Property ObjectNo() As Integer
        Get
            Return _objectNo
        End Get
        Set(ByVal value As Integer)
            _objectNo = value
        End Set
    End Property

    Friend Overrides Sub ParseText()
        ' The value is split at its last space, so the type name may hold spaces: "Codeunit 80"
        ' gives "Codeunit" to GetByKey and 80 as the number.
        Dim value As String = Trim(Text)
        Dim pos As Integer = InStrRev(value, " ")
        _objectType = 0
        _objectNo = 0
        If pos = 0 Then
            Exit Sub
        End If
        Dim definition As CALObject.ObjectDefinition = CALObject.ObjectType.GetByKey(Trim(Left(value, pos - 1)))
        If definition IsNot Nothing Then
            _objectType = definition.Id
        End If
        ' A number that does not parse leaves _objectNo at 0, since TryParse sets it to 0 on
        ' failure.
        Integer.TryParse(Mid(value, pos + 1), _objectNo)
    End Sub

    Friend Overrides Sub RebuildText()
        Dim definition As CALObject.ObjectDefinition = CALObject.ObjectType.GetById(ObjectType)
        ' With an unknown type id, Text keeps its old value.
        If definition Is Nothing Then
            Exit Sub
        End If
        Text = String.Format("{0} {1}", definition.Name, ObjectNo)
    End Sub

End Class
