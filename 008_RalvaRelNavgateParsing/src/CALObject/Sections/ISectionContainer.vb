Option Strict On
Option Explicit On
Option Infer On

Imports RalvaRel.Navgate.Parsing.Conversion
Imports RalvaRel.Navgate.Parsing.AddElement
Imports RalvaRel.Navgate.Parsing.CALObject.Properties
Imports RalvaRel.Navgate.Parsing.Compiler.SyntaxNodes
Imports RalvaRel.Navgate.Parsing.Navigate
Imports RalvaRel.Navgate.Parsing.ObjectTree


Namespace CALObject.Sections
''' <summary>   Identifies the CALObjects with sections in them.
''' For example: <see cref="CALObject.NavObject"/>, <see cref="CALObject.Elements.ElementBase"/>
''' and <see cref="CALObject.SectionBase"/>.  
''' Used by <see cref="ISyntaxNode.Prepare"/>              </summary>
Public Interface ISectionContainer

  ''' <summary>
  ''' Looks up by Integer section id and returns the concrete SectionBase, not an interface.
  ''' </summary>
  Function GetSectionBySectionType(sectionId As Integer) As SectionBase

  ''' <summary>   The sections held, in C/AL order.   </summary>
  Property Sections() As System.Collections.ObjectModel.Collection(Of ISection)

End Interface

''' <summary>
''' None is 0, so an unset SectionMainType reads as None. Inserting a member renumbers the ones
''' after it.
''' </summary>
Public Enum SectionMainType
  None
  NavObject
  Elements
  Container
  Element
  PlainText
End Enum

End Namespace
