Namespace Parsing

    ''' <summary>
    ''' The code of the object under check.
    ''' </summary>
    Friend NotInheritable Class SourceCode

        ''' <summary>
        ''' Called once the section with SecondSectionId has been parsed.
        ''' </summary>
        Friend Sub MakeReady()
            Throw New NotImplementedException("[P3]")
        End Sub

    End Class

End Namespace
