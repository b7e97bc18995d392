' Default IError that reports no auto-correction: CanAutoCorrect is False, AutoCorrect does
' nothing and PropertyContainer is Nothing, while the error classes derived from it override all
' three.
Imports RalvaRel.Navgate.Parsing.CALObject.Properties
Imports RalvaRel.Navgate.Parsing.Parsing.Errors

Friend Class CorrectableErrorBase
    Implements IError

    Public Overridable ReadOnly Property CanAutoCorrect() As Boolean Implements IError.CanAutoCorrect
        Get
            Return False
        End Get
    End Property

    Public Overridable Sub AutoCorrect() Implements IError.AutoCorrect

    End Sub

    Public Overridable Function PropertyContainer() As IPropertyContainer Implements IError.PropertyContainer
        Return Nothing
    End Function

End Class
