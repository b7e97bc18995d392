Option Strict On
Option Explicit On
Option Infer On

Imports RalvaRel.Navgate.Parsing.CALObject.Properties
Imports RalvaRel.Navgate.Parsing.CALObject.Sections
Imports RalvaRel.Navgate.Parsing.Compiler.SyntaxNodes
Imports RalvaRel.Navgate.Parsing.Compiler.Tokens
Imports RalvaRel.Navgate.Parsing.Navigate
Imports RalvaRel.Navgate.Parsing.Parsing
Imports RalvaRel.Navgate.Parsing.References
Imports RalvaRel.Navgate.Parsing.Compiler
Imports RalvaRel.Navgate.Parsing.ObjectTree
Imports RalvaRel.Navgate.Parsing.CALObject.Variables
Imports RalvaRel.Navgate.Parsing.AddElement
Imports RalvaRel.Navgate.Parsing.Conversion

Namespace CALObject.Elements
''' <summary>  Defines an element in a <see cref="CALObject.NavObject"/>.
''' Some examples of elements are: Fields, Keys, FieldGroups, Controls and Dataitems      </summary>
Public Interface IElement
  Inherits ISectionContainer, IPropertyContainer, IRelationProvider

    ''' <summary>   The <see cref="IElementContainer"/> containing this element.   </summary>
    Property Parent As IElementContainer

    ''' <summary>   The element id from <see cref="CALObject.ElementDefinitionBase.DefaultElementProperty"/>  </summary>
    Property ElementId As Integer

    ''' <summary>
    ''' Separate from ElementId, which comes from the definition's default element property. Both
    ''' are read-write Integers, and nothing in this contract keeps the two equal.
    ''' </summary>
    Property Id As Integer

    ''' <summary>   Return the idÂ´s value(including quotes <![CDATA["]]>) found in the element.
    ''' For some elements this will simply be a number. For example: for fields or controls. For others,
    ''' It will be a qouted text. For example: variables or table keys.
    ''' This value is defined by <see cref="CALObject.ElementDefintion.DefaultElementProperty"/>.   </summary>
    ''' <example>if <see cref="CALObject.ElementDefintion.DefaultElementProperty"/> has the value
    ''' KeyGroups then Name will return something like:
    ''' <![CDATA[Sum; ]]>   </example>
    Property Name() As String


    ''' <summary>
    ''' Declared as a function rather than a property, so the answer is worked out from current
    ''' content on each call.
    ''' </summary>
    Function IsEmpty() As Boolean

    ''' <summary>   Must return the objectnode string for this element.     </summary>
    Function CollapsedContent() As String

    ''' <summary>   The ElementDefintion for this element type. </summary>
    Property ElementDefinition() As ElementDefinition

  ''' <summary>   Add an element from the text pointed to by the parser.  </summary>
  Overloads Sub Parse(parser As Parser)

  ''' <summary>
  ''' These are separate settable values from Name and Id. Nothing here ties them together, so
  ''' changing Name or Id does not by itself move these ranges.
  ''' </summary>
  Property NameRange() As Range
  Property IdRange() As Range

End Interface

End Namespace
