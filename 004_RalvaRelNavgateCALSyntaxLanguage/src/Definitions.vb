''' <summary>
''' Keys shared by the language services.
''' </summary>
Friend NotInheritable Class Definitions

    ''' <summary>
    ''' The style keys of the highlights.
    ''' </summary>
    Friend NotInheritable Class HighlightingStyleTypes
        Public Const Reference As String = NameOf(Reference)
    End Class

End Class
