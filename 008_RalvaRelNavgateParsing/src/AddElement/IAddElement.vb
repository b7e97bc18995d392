' Contract for an add-element action: Execute carries it out and returns an untyped Object, and
' the read-only Path goes with it.
Imports System.ComponentModel
Imports RalvaRel.Navgate.Parsing.CALObject.Elements
Imports RalvaRel.Navgate.Parsing.CALObject.Variables
Imports RalvaRel.Navgate.Parsing.Identification
Imports RalvaRel.Navgate.Parsing.Navigate
Imports RalvaRel.Navgate.Parsing.CALObject

Namespace AddElement
  Public Interface IAddElement

    Function Execute() As Object

    ReadOnly Property Path() As String


  End Interface

End Namespace
