' Value types in numbered groups: None to Query take 0 to 9, Action restarts at 20, and Value
' restarts at 100.
Option Strict On
Option Explicit On
Option Infer On

Namespace CALObject
Public Enum ValueType
  None
  Record
  Form
  Report
  Dataport
  Codeunit
  XMLport
  MenuSuite
  Page
  Query
  ''' <summary>
  ''' Numbering jumps here, so Automation becomes 21 and BigInteger 22.
  ''' </summary>
  Action = 20
  Automation
  BigInteger
  BigText
  Binary
  [Boolean]
  [Char]
  Code
  [Date]
  DateFormula
  DateTime
  [Decimal]
  Dialog
  DotNet
  Duration
  FieldRef
  File
  GUID
  InStream
  [Integer]
  KeyRef
  OCX
  [Option]
  OutStream
  RecordID
  RecordRef
  System
  Text
  TextConst
  Time
  TransactionType
  [Variant]
  [Byte]
  TableFilter
  Unknown
  SecurityFilter
  ExecutionMode
  ClientType
  ObjectType
  TextEncoding

  ''' <summary>
  ''' Second jump, so Error becomes 101 and Number 102, continuing on to Undefined.
  ''' </summary>
  [Value] = 100
  [Error]
  Number
  Field
  BLOB
  FieldValue
  FieldType
  FieldClass
  Array
  Variable
  DefaultLayout
  ReportFormat
  OemText
  OemCode
  TableConnectionType
  FilterPageBuilder
  RecordRecordRef
  FieldOrInteger
  Key
  Table
  Label
  Undefined
End Enum

End Namespace
