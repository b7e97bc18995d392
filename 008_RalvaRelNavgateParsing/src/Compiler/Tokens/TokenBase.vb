' Base class for the token kinds. It holds the start and end locations, the token type and id, and
' an Identity created fresh in the constructor. Offset properties read from the locations and
' return 0 for an empty location, while line and character read the location's position directly.
' CreateSpanFrom joins this token and a later one into a single ValueToken that covers both.
Imports RalvaRel.Navgate.Parsing.Compiler.Tokens
Imports RalvaRel.Navgate.Parsing.Improvements
Imports RalvaRel.Navgate.Parsing.Identification
Imports RalvaRel.Navgate.Parsing.Navigate

Namespace Compiler.Tokens
    Public MustInherit Class TokenBase
        Implements IToken

        'Public Properties -----------------------------------------
        Friend Overridable Property StartLocation As Location Implements IToken.StartLocation
        Friend Overridable Property EndLocation As Location Implements IToken.EndLocation
        ''' <summary>
        ''' Overridable so each concrete token class can fix its own kind by overriding it with an
        ''' initializer.
        ''' </summary>
        Friend Overridable Property Type As TokenType Implements IToken.Type
        Friend Property Id As TokenId Implements IToken.Id
        Friend Property Identity As Identity Implements IToken.Identity

        'Public ------------------------------------------------
        Public Overridable Property Text As String Implements IToken.Text

        'Constuctors -----------------------------------------
        Protected Sub New()
            ' Each token gets its own Identity, which CreateSpanFrom clones rather than shares.
            Identity = New Identity
        End Sub

        'For Getting the location of the string
        Friend Overridable ReadOnly Property StartOffset As Integer Implements IToken.StartOffset
            Get
                If StartLocation = Location.Empty Then Return 0
                Return StartLocation.Offset
            End Get
        End Property
        ''' <summary>
        ''' StartLine, StartCharacter and EndCharacter make no Location.Empty check, unlike the
        ''' offset properties.
        ''' </summary>
        Friend ReadOnly Property StartLine As Integer Implements IToken.StartLine
            Get
                Return StartLocation.Position.Line
            End Get
        End Property
        Friend ReadOnly Property StartCharacter As Integer Implements IToken.StartCharacter
            Get
                Return StartLocation.Position.Character
            End Get
        End Property

        'For Getting the location of the string
        Friend Overridable ReadOnly Property EndOffset As Integer Implements IToken.EndOffset
            Get
                If EndLocation = Location.Empty Then Return 0
                Return EndLocation.Offset
            End Get
        End Property
        Friend ReadOnly Property EndCharacter As Integer Implements IToken.EndCharacter
            Get
                Return EndLocation.Position.Character
            End Get
        End Property

        'Public Methods --------------------------------------------
        Friend Function CreateSpanFrom(ByVal newToken As IToken) As ValueToken
            ' Only the start of this token, the end of newToken and a clone of this Identity are
            ' set. For example, tokens at offsets 10 to 12 and 20 to 25 give a span from 10 to 25.
            Dim span = New ValueToken()
            span.StartLocation = StartLocation
            span.EndLocation = newToken.EndLocation
            span.Identity = Identity.Clone()

            Return span
        End Function

        Friend Function IsIdentifierOrValue() As Boolean
            If Type = TokenType.Identifier Then
                Return True
            Else
                Return (Type = TokenType.Value)
            End If
        End Function

        'Overrides ------------------------------------------------
        Public Overrides Function ToString() As String
            Return String.Format("", StartOffset, EndOffset, Text, Id)
        End Function

    End Class
End Namespace
