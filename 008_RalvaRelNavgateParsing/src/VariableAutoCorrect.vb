' Defines two auto-correctable errors for a variable. One replaces its Id and the other rebuilds
' its Name, each by asking AddElementVariable for a new value within the variable's Parent.
Imports RalvaRel.Navgate.Parsing.AddElement
Imports RalvaRel.Navgate.Parsing.CALObject.Properties
Imports RalvaRel.Navgate.Parsing.CALObject.Variables

Friend NotInheritable Class VariableIdCorrector
    Inherits CorrectableErrorBase
    Private Property Variable As Variable

    Sub New(variable2 As Variable)
        Me.Variable = variable2
    End Sub

    Public Overrides ReadOnly Property CanAutoCorrect As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides Sub AutoCorrect()
        Variable.Id = AddElementVariable.NewId(Variable.Parent)
    End Sub

    ''' <summary>
    ''' The variable itself is returned as the container, which works because Variable is assignable
    ''' to IPropertyContainer.
    ''' </summary>
    Public Overrides Function PropertyContainer() As IPropertyContainer
        Return Variable
    End Function
End Class

Friend NotInheritable Class VariableNameCorrector
    Inherits CorrectableErrorBase
    Private Property Variable As Variable

    Sub New(variable2 As Variable)
        Me.Variable = variable2
    End Sub

    Public Overrides ReadOnly Property CanAutoCorrect As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides Sub AutoCorrect()
        Dim name = Variable.Name
        ' Strips trailing digits before the base goes to NewName. For example, "Count12" becomes
        ' "Count" after two passes.
        Do While Char.IsDigit(CChar(Right(name, 1)))
            name = Mid(name, 1, Len(name) - 1)
        Loop
        Variable.Name = AddElementVariable.NewName(Variable.Parent, name)
    End Sub


    Public Overrides Function PropertyContainer() As IPropertyContainer
        ' Returns the same variable whose Name AutoCorrect changes.
        Return Variable
    End Function

End Class
