' Holds a field name and its source range, and checks that name against a table:
' ValidateIdentifier registers an identification token for the name and range with the parser,
' then adds a parser error on that token when no field of that name is found for the given table
' number.
Imports RalvaRel.Navgate.Parsing.Compiler.Tokens
Imports RalvaRel.Navgate.Parsing.Identification
Imports RalvaRel.Navgate.Parsing.Parsing

Namespace CALObject
    Public NotInheritable Class Field

        Private _name As String
        Private _range As RalvaRel.Navgate.Parsing.Navigate.Range

        ''' <summary>
        ''' Range starts as a new instance so that ValidateIdentifier has a range to pass even when
        ''' the caller never assigns one.
        ''' </summary>
        Public Sub New()
            Range = New RalvaRel.Navgate.Parsing.Navigate.Range()
        End Sub

        Public Property Name As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                _name = value
            End Set
        End Property

        Friend Property Range As RalvaRel.Navgate.Parsing.Navigate.Range
            Get
                Return _range
            End Get
            Set(ByVal value As RalvaRel.Navgate.Parsing.Navigate.Range)
                _range = value
            End Set
        End Property

        Friend Sub ValidateIdentifier(ByVal parser As Parser, ByVal tableNo As Integer)
            Dim token As IToken = PlaceholderScope.AddIdentificationToken(parser.IdentificationTokens, Range, Name)
            If Not Identifier.FindFieldByName(tableNo, token) Then
                parser.AddError(token, String.Format("", Name))
            End If
        End Sub

        Public Overrides Function ToString() As String
            Return Name
        End Function

    End Class
End Namespace
