Option Strict On
Option Explicit On
Option Infer On

Namespace CALObject.Properties
''' <summary>   Defines an object that can hold some <see cref="IProperty"/>. 
''' For example: <see cref="Elements.IElement"/> and <see cref="Sections.ISection"/>.   </summary>
Public Interface IPropertyContainer

  ReadOnly Property PropertyPrefix() As String

  ''' <summary>
  ''' The Integer id used here is the same key taken by PropertyVisible, ValidPropertyGridValue,
  ''' SetPropertyGridValue, DefaultValue and CanResetProperty.
  ''' </summary>
  Function GetPropertyByPropertyType(propertyId As Integer) As IProperty

  Function PropertyVisible(propertyId As Integer) As Boolean

  ''' <summary>  Return true if the property has a "valid" value for display in a <see cref="System.Windows.Forms.PropertyGrid"/></summary>
  Function ValidPropertyGridValue(propertyId As Integer, propertyValue As Object) As Boolean

  ''' <summary>
  ''' Set a grid value.
  ''' If value hasn't been stored then it is added.
  ''' If value is new then it is stored.
  ''' </summary>
  Sub SetPropertyGridValue(propertyId As Integer, propertyValue As Object)

  ''' <summary>   Return the properties cal code. Defined to make it consistant with <see cref="Elements.IElement"/>.   </summary>
  Function GetCal() As String

  ''' <summary>
  ''' Returns Object, so callers must compare it using the property's own value type.
  ''' </summary>
  Function DefaultValue(propertyId As Integer) As Object

  Function CanResetProperty(propertyId As Integer) As Boolean

  ''' <summary>   The properties held, in C/AL order.   </summary>
  Property Properties() As System.Collections.ObjectModel.Collection(Of IProperty)

  ''' <summary>   The characters of the container.   </summary>
  Property Range() As Navigate.Range

  ''' <summary>
  ''' The properties allowed here. mainType True gives the main definition of the kind, False the
  ''' one that applies to this container.
  ''' </summary>
  Default ReadOnly Property PropertyContainerDefinition(mainType As Boolean) As PropertyContainerDefinition

End Interface

''' <summary>
''' Values are implicit, from Text = 0 to NamespacePrefix = 44. Unknown sits at 15, not 0, so an
''' unset value reads as Text. Inserting a member renumbers every later one.
''' </summary>
Public Enum PropertyValueType
  Text
  YesNo
  Caption
  CalcFormula
  Trigger
  Relation
  Container
  View
  Link
  [Integer]
  FormNo
  FieldList
  Permissions
  OptionString
  TableNo
  Unknown
  TableInteger
  PageNo
  PageName
  Field
  Expression
  Options
  CharAllowed
  DecimalPlaces
  FieldValue
  ValuesAllowed
  SignDisplacement
  ShortCutKey
  [Object]
  ControlName
  ControlAddIn
  ControlId
  Chart
  ControlList
  Color
  [Char]
  RecordId
  Guid
  LinkReference
  [Date]
  Time
  VariableSubType
  AccessByPermission
  XmlNamespace
  NamespacePrefix
  Code
  System_Version
  XSDBoolean
End Enum
End Namespace
