''' <summary>
''' A property whose error message is the text in its private pErrorMessage field, returned
''' unchanged.
''' </summary>
Friend NotInheritable Class ErrorProperty
    Inherits RalvaRel.Navgate.Parsing.CALObject.Properties.PropertyBase

    Private pErrorMessage As String

    Friend Overrides ReadOnly Property ErrorMessage() As String
        Get
            Return pErrorMessage
        End Get
    End Property
End Class

