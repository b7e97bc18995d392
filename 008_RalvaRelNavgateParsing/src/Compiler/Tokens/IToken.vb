Option Strict On
Option Explicit On
Option Infer On

Imports RalvaRel.Navgate.Parsing.Compiler.Tokens

Namespace Compiler.Tokens
  '''<summary>
  ''' Tokens are read from the text and 
  ''' transformed to something relevant CodeUnitNode.
  ''' A token is the smallest entity discoverd and
  ''' able to be atached till something else.
  ''' </summary>
  Public Interface IToken

    Property Text() As String

    Property StartLocation() As Navigate.Location
    Property EndLocation() As Navigate.Location
    Property Type() As TokenType
    Property Id() As TokenId
    Property Identity() As Identification.Identity

    ReadOnly Property StartOffset() As Integer
    ReadOnly Property StartLine() As Integer
    ReadOnly Property StartCharacter() As Integer
    ReadOnly Property EndOffset() As Integer
    ReadOnly Property EndCharacter() As Integer

    ''' <summary>
    ''' True when the token has the given TokenId.
    ''' </summary>
    Function Is_(id2 As TokenId) As Boolean

  End Interface

  ''' <summary>
  ''' Values are implicit, starting with None = 0, so an unset TokenId reads as None. Identifier is
  ''' 58 and Exit is 59.
  ''' </summary>
  Public Enum TokenId
    None
    Node 'Is used for identifying ReadToken
    AdditionMe
    Assignment
    DivisionMe
    MultiplicationMe
    SubtractionMe
    Addition
    [And]
    Compare
    [Div]
    Division
    [Mod]
    Multiplication
    [Not]
    [Or]
    Subtraction
    [Xor]
    OpenParenthesis
    OpenSquareBrace
    CloseParenthesis
    CloseSquareBrace
    CloseProperty
    Dot
    DoubleColon
    MultiLineCommentText
    NewLine
    SingleLineCommentText
    Whitespace
    Begin
    [Case]
    [For]
    ForEach
    [If]
    Repeat
    [With]
    [While]
    Colon
    Comma
    [Do]
    DownTo
    DoubleDot
    [Else]
    [End]
    [In]
    [Of]
    SemiColon
    [Then]
    [To]
    [Until]
    [Date]
    DateTime
    [Decimal]
    [False]
    [Integer]
    [Text]
    [Time]
    [True]
    Identifier
    [Exit]

    'Errors is handled in the parsing- and prepare phase.
    'When we doing the parsing we experience some unexpected behaviour by the parser.
    'When calling Preapre we experience unexcepted tokens being fed. For example an semi-colon inside variable definitions.
    AssertError
    [Break]

    'Appended after Break, so the numbers above stay as documented.
    DataType
    [Function]
    Variable
    OpenProperty
    Operators

  End Enum

  ''' <summary>
  ''' A separate and smaller code list than TokenId. Its None is also 0, so an unset value reads as
  ''' None.
  ''' </summary>
  Public Enum TokenType
    None
    Assignment
    AssertError
    [Break]
    Close
    Empty
    [Exit]
    Glue
    Identifier
    Keyword
    NewLine
    Node
    Open
    [OpenKeyword]
    [Operator]
    Value
  End Enum
End Namespace
