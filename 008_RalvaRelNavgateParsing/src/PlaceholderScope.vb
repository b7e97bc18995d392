Imports System.Collections.ObjectModel
Imports RalvaRel.Navgate.Parsing.Compiler.Tokens
Imports RalvaRel.Navgate.Parsing.Navigate

''' <summary>
''' Makes the identifier tokens for names read outside procedure code (object, element, field,
''' table and variable names), so they can be bound and reported like tokens of the code.
''' </summary>
Friend NotInheritable Class PlaceholderScope

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Creates an identifier token spanning range with the given text, adds it to tokens and
    ''' returns it.
    ''' </summary>
    Friend Shared Function AddIdentificationToken(tokens As Collection(Of IToken), range As Range, text As String) As IToken
        Dim token As New RalvaRel.Navgate.Parsing.IdentifierToken
        token.StartLocation = range.StartLocation
        token.EndLocation = range.EndLocation
        token.Text = text
        tokens.Add(token)
        Return token
    End Function

End Class
