#Region " Namespaces "

Imports ActiproSoftware.Text.Lexing

#End Region

''' <summary>
''' Represents a lexer for a specific language.
''' </summary>
Friend NotInheritable Class NullLexer
    Implements ILexer

#Region " Properties "

    Public ReadOnly Property Key As String Implements ILexer.Key
        Get
            Return Nothing
        End Get
    End Property

#End Region

End Class
