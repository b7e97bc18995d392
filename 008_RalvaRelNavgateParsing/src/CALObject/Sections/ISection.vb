Option Strict On
Option Explicit On
Option Infer On

Imports RalvaRel.Navgate.Parsing.CALObject.Elements
Imports RalvaRel.Navgate.Parsing.Navigate

Namespace CALObject.Sections
''' <summary>   A section of a <see cref="ISectionContainer"/>, holding its elements.   </summary>
Public Interface ISection
  Inherits IElementContainer

  ''' <summary>   The <see cref="ISectionContainer"/> holding this section.   </summary>
  Property Parent() As ISectionContainer

  ''' <summary>   The section id, a key of <see cref="SectionType"/>.   </summary>
  Property SectionId() As Integer

  ''' <summary>   The characters of the section.   </summary>
  Property Range() As Range

End Interface
End Namespace
