Namespace Parsing

    ''' <summary>
    ''' The code of the object under check.
    ''' </summary>
    Friend NotInheritable Class SourceCode

        Private ReadOnly mOwner As ParseObject

        Friend Sub New(owner As ParseObject)
            mOwner = owner
        End Sub

        ''' <summary>
        ''' Called once the section with SecondSectionId (the data items) has been parsed: the code
        ''' that follows is inside no data item, so the data item layers still open are left.
        ''' </summary>
        Friend Sub MakeReady()
            Do While mOwner.Scope.Indentations.Any(Function(layer) layer.IndentType = IndentType.DataItem)
                mOwner.Scope.PopLayer()
            Loop
        End Sub

    End Class

End Namespace
