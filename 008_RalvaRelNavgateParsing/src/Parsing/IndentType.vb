' Indent kinds, numbered implicitly: DataItem is 0, Object 1 and With 2.
Option Strict On
Option Explicit On
Option Infer On

Namespace Parsing
Public Enum IndentType
  DataItem
  [Object]
  [With]
End Enum
End Namespace
