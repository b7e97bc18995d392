Option Strict On
Option Explicit On
Option Infer On

Imports RalvaRel.Navgate.Parsing.CALObject.Properties
Imports RalvaRel.Navgate.Parsing.CALObject.Sections
Imports RalvaRel.Navgate.Parsing.Compiler
Imports RalvaRel.Navgate.Parsing.Compiler.Tokens

Namespace Compiler.SyntaxNodes

  Public Interface ISyntaxNode
    ''' <summary>
    ''' Type is settable, so a node's NodeType can change after the node is created.
    ''' </summary>
    Property Type() As NodeType

    ''' <summary>
    ''' Preperes the syntexnode to accept token. 
    ''' We identify the relevant <see cref="CALObject.Elements.IElement"/> or <see cref="CALObject.Elements.IElement"/> for the cal object but it isn't added to the object.
    ''' <example>
    ''' Before we have read the Object-Type and Object-Id we don't know to which object the code is related and would be needed when reading
    ''' the following <see cref="SyntaxNodeComposite"/>.
    ''' </example> 
    ''' </summary>
    Overloads Sub Prepare(token As IToken)

    ''' <summary>
    ''' Start by finding the innner node that should start receive the token.
    ''' This means that on a <see cref="CCMain"/> node that we search for a <see cref="NodeType.Procedure"/> inside
    ''' of it and "transfer" ... 
    ''' </summary>
    Overloads Sub AddToken(token As IToken)

    Overloads Sub Finish(token As IToken)

    Sub Close(token As IToken)

    Function NodeAtOffset(offset As Integer) As ISyntaxNode

    Function TokenAtOffset(offset As Integer) As IToken

    Function FullTree(indent As Integer) As String

    Function ReturnToken(token As IToken) As Boolean

    ''' <summary>
    ''' Filters by NodeType as well as offset, unlike NodeAtOffset, which matches a node of any
    ''' type.
    ''' </summary>
    Function GetNodeBeforeOffset(nodeType As NodeType, offset As Integer) As ISyntaxNode

    Property ParentNode() As ISyntaxNode

    ReadOnly Property Tokens() As ObjectModel.Collection(Of IToken)

    ReadOnly Property ChildNodes() As ObjectModel.Collection(Of ISyntaxNode)

    Property StartOffset() As Integer

    ''' <summary>
    ''' 0 while the node is still open.
    ''' </summary>
    Property EndOffset() As Integer

    ''' <summary>
    ''' The token that stands for this node inside the tree.
    ''' </summary>
    ReadOnly Property NodeToken() As TokenNode

  End Interface
  ''' <summary>
  ''' Values are implicit, starting with Begin = 0. The order is alphabetical except for Dimension.
  ''' Inserting a member renumbers every later one.
  ''' </summary>
  Public Enum NodeType
    ' Statement-nodes;
    Begin
    [Break]
    [Case]
    CaseItem
    [Exit]
    Expression
    [For]
    [ForEach]
    Glued
    [If]
    [In]
    List
    MainExpression
    MainProcedure
    Parenthesis
    Procedure
    [Repeat]
    Statement
    Statements
    Dimension
    Variable
    [While]
    [With]
    ' Appended, so the numbers above stay as they are.
    Assignment
    Factor
    Switch
    FunctionCall
  End Enum

End Namespace
