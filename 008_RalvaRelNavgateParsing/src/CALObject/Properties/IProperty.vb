Option Strict On
Option Explicit On
Option Infer On

Imports RalvaRel.Navgate.Parsing.Conversion
Imports RalvaRel.Navgate.Parsing.Navigate
Imports RalvaRel.Navgate.Parsing.Parsing
Imports System.Collections.ObjectModel
Imports RalvaRel.Navgate.Parsing.References
Imports System.Collections.Specialized

Namespace CALObject.Properties
''' <summary>   Defines a <see cref="Elements.IElement"/> property.   </summary>
Public Interface IProperty

  ''' <summary>
  ''' The <see cref="Elements.IElement"/> or <see cref="Sections.ISection"/> containing this property.
  ''' </summary>
  Property Parent() As IPropertyContainer

  Sub ParseText()

  Sub RebuildText()

  ''' <summary>
  ''' Reads from an ObjReader, while Parse reads from a Parser. A property can be filled from either
  ''' source.
  ''' </summary>
  Sub Read(reader As ObjReader)

  ''' <summary>   Add this property to the object.    </summary>
  Sub Write(codeBuilder As CodeBuilder, startPos As Integer,
            afterPromoted As Boolean, addSpaces As Boolean)

  ''' <summary>   Read property definition value.  </summary>
  Sub ReadPromoted(propValue As String)

  ''' <summary>   Return the value in C/AL format.
  ''' Includes both promoted properties and methods.  </summary>
  Function PromotedCALCode() As String

  ''' <summary>   The lines containing this property.
  ''' If the property is promoted then both line1 and line2 must be filled in. </summary>
  Property Range() As Range

  ''' <summary>
  ''' This is a Sub whose collections are passed in by the caller. Any result must therefore go into
  ''' existingReferences and references.
  ''' </summary>
  Sub GetReferences(existingReferences As StringCollection,
                    references As Collection(Of Reference))

  ''' <summary>   Create a new property from the parser text.   </summary>
  Overloads Sub Parse(parser As Parser)

  ''' <summary>  Return true if the property has a "valid" value for display in a <see cref="System.Windows.Forms.PropertyGrid"/></summary>
  Function ValidPropertyGridValue(propertyValue As Object) As Boolean

  ''' <summary>   Return true if a property can be defined for the section.  </summary>
  Function PropertyInContainer(parser As Parser) As Boolean

  ''' <summary>   The property value as written in C/AL, after the separator.   </summary>
  Property Text() As String

  ''' <summary>   The id given by <see cref="PropertyType"/>.   </summary>
  Property PropertyId() As Integer

  ''' <summary>   The value shown in and taken from the property grid.   </summary>
  Property PropertyGridValue() As Object

  ''' <summary>   The characters holding the value only.   </summary>
  Property ValueRange() As Range

  ''' <summary>   The message reported when the value is not valid.   </summary>
  ReadOnly Property ErrorMessage() As String

End Interface
End Namespace
