' Holds one parameter's value together with how often it may occur (one, optional or an optional
' list), plus an optional name, a variable flag and an object number. The constructors that take
' isOptional turn it into Optional or One. The others set the repeat kind directly.
' ParameterDescription builds the text for this parameter from ToString, adding separators when it
' is not the first parameter and marker letters when it is optional.
Imports RalvaRel.Navgate.Parsing.CALObject

Namespace References
Public NotInheritable Class Parameter
    Friend Property Name As String

    Public Property Value As Value

    Friend Property Repeat As RepeatableType

    ''' <summary>
    ''' Value stays Nothing and Repeat keeps the enum's zero value until they are assigned. ToString
    ''' needs Value when Name is empty.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(value As Value)
        Me.Value = value
        Me.Repeat = RepeatableType.One
    End Sub

    Public Sub New(value As Value, isOptional As Boolean)
        Me.Value = value

        If isOptional Then
            Me.Repeat = RepeatableType.Optional
        Else
            Me.Repeat = RepeatableType.One
        End If
    End Sub

    Public Sub New(value As Value, isOptional As Boolean, variable As Boolean)
        Me.Value = value

        If isOptional Then
            Me.Repeat = RepeatableType.Optional
        Else
            Me.Repeat = RepeatableType.One
        End If

        Me.Variable = variable
    End Sub

    Public Sub New(value As Value, repeatableType As RepeatableType)
        Me.Value = value
        Me.Repeat = repeatableType
    End Sub

    Public Sub New(value As Value, repeatableType As RepeatableType, variable As Boolean)
        Me.Value = value
        Me.Repeat = repeatableType
        Me.Variable = variable
    End Sub

    Public Function ParameterDescription(firstParameter As Boolean) As String
        Dim description As New System.Text.StringBuilder

        ' For an optional parameter that is not first, the result is ChrW(31), "d", ChrW(19),
        ' ChrW(31), the text and then "b". As the first parameter it is "d", the text and then
        ' "b".
        If Me.Repeat = RepeatableType.Optional Or Me.Repeat = RepeatableType.OptionalList Then
            If Not firstParameter Then
                description.Append(ChrW(31))
            End If

            description.Append("d")
        End If

        If Not firstParameter Then
            description.Append(ChrW(19) & ChrW(31))
        End If

        description.Append(Me.ToString)

        If Me.Repeat = RepeatableType.Optional Then
            description.Append("b")
        End If

        If Me.Repeat = RepeatableType.OptionalList Then
            description.Append("")
        End If

        Return description.ToString

    End Function

    Public Overrides Function ToString() As String

        If String.IsNullOrEmpty(Me.Name) OrElse Me.Name = "" Then
            Return Me.Value.ToString
        Else
            ' Name and Value are joined with no separator between them.
            Return String.Format("{0}{1}", Me.Name, Me.Value)
        End If

    End Function

    Friend Property Variable As Boolean

    Friend Property ObjectNo As Integer

End Class

End Namespace
