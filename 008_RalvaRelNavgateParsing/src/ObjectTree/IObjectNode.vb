Option Strict On
Option Explicit On
Option Infer On

Imports System.Collections.ObjectModel
Imports RalvaRel.Navgate.Parsing.CALObject.Properties
Imports RalvaRel.Navgate.Parsing.Compiler.SyntaxNodes
Imports RalvaRel.Navgate.Parsing.Compiler.Tokens
Imports RalvaRel.Navgate.Parsing.AddElement
Imports RalvaRel.Navgate.Parsing.Parsing

Namespace ObjectTree
Public Interface IObjectNode

  ''' <summary>
  ''' Read-only, so a node's type is fixed by its implementation.
  ''' </summary>
  ReadOnly Property ObjectNodeType() As ObjectNodeType

  Property Parent() As IObjectNode

  Property Children() As Collection(Of IObjectNode)

  ''' <summary>
  ''' Store the <see cref="IToken.StartOffset">start offset</see>. It is used
  ''' to find the shortest <see cref="IToken"/> in the subtree that matches
  ''' <see cref="Find(List(Of IToken).Enumerator, Dictionary(Of Integer, IToken))" />
  ''' </summary>
  Property StartOffset() As Integer?

  ''' <summary>
  ''' Used by <see cref="SyntaxNodeExpr.GetTokenAtOffset"/> when searching for a node.
  ''' </summary>
  Property EndOffset() As Integer?

  Function GetBestPropertyContainer() As IPropertyContainer

  ''' <summary>
  ''' The property container the node stands for, or Nothing.
  ''' </summary>
  Property PropertyContainer() As IPropertyContainer

  Sub Parse(parser As Parser)

  Function FindDescendantNode(offset As Integer) As IObjectNode

  ''' <summary>
  ''' ByRef lets an implementation replace the caller's collection, not only add to it.
  ''' </summary>
  Sub AddElements(ByRef addElementItems As Collection(Of AddElementBase))

End Interface

''' <summary>
''' Values start at 1, so the default 0 is not a node type.
''' </summary>
Public Enum ObjectNodeType
  Objects = 1
  [Object] = 2
  Section = 3
  Element = 4
  Procedure = 5
  Variable = 6
  [Property] = 7
  Range = 8
End Enum
End Namespace
