' Describes an entity that references resolve to: its name, parameters, return value, kind, owning
' object type and number, and system members. Three lookups by name each return another entity.
' The description and quick-info functions build the text shown for it, and ObjectPosition locates
' it.
Option Strict On
Option Explicit On
Option Infer On

Imports RalvaRel.Navgate.Parsing.CALObject
Imports RalvaRel.Navgate.Parsing.Compiler
Imports RalvaRel.Navgate.Parsing.Identification
Imports RalvaRel.Navgate.Parsing.Navigate
Imports RalvaRel.Navgate.Parsing.References
Imports RalvaRel.Navgate.Parsing.Compiler.Tokens
Namespace References.Entities

Public Interface IEntity
  Property Name() As String
  Property Parameters() As Parameters
  Property ReturnValue() As Value
  Property EntityType() As EntityType
  Property ObjectType() As Integer
  Property ObjectNo() As Integer
  ReadOnly Property Id() As Integer
  Property SystemMembers() As Members

  Function GetAnyMember(memberName As String) As IEntity
  Function GetMember(memberName As String) As IEntity
  Function GetSystemMember(memberName As String) As IEntity

  Function CompletionItemDescription() As String
  Function Description() As String
  Function ParameterDescription() As String
  Function ReturnValueDescription() As String

  Function InstanceQuickInfo() As String
  Function ExtraQuickInfo(instance As Instance) As String
  Function ObjectPosition() As ObjectPosition


End Interface

End Namespace
