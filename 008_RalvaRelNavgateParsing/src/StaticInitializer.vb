''' <summary>
''' Gives the text to use for a stored literal. The literals are kept as they are stored, so the
''' text is the argument unchanged.
''' </summary>
Friend NotInheritable Class StaticInitializer

    Friend Shared Function awo(ByVal s As String) As String
        Return s
    End Function

End Class
