Option Strict On
Option Explicit On
Option Infer On

Imports RalvaRel.Navgate.Parsing.Parsing
Imports RalvaRel.Navgate.Parsing.References
Imports RalvaRel.Navgate.Parsing.CALObject.Properties

Namespace CALObject.Elements
''' <summary>   This inteface is implemented by <see cref="NavgateReference"/> 
''' and is inteded to give access to the elements containen in it.  </summary>
Public Interface IElementContainer

  ''' <summary>   Return element with matching id.   </summary>
  Function GetElementById(elementId As Integer) As IElement

  ''' <summary>   Return element with matching name.   </summary>
  Function GetElementByName(elementName As String) As IElement

  ''' <summary>
  ''' Container counterpart of IElement.Parse. Both take the Parser and read the text it currently
  ''' points to.
  ''' </summary>
  Sub ParseElementContainer(parser As Parser)

  ''' <summary>   The elements held, in C/AL order.   </summary>
  Property Elements() As System.Collections.ObjectModel.Collection(Of IElement)

End Interface
End Namespace
