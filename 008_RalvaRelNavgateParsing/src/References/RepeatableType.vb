' Repeat kinds, numbered implicitly: One is 0, Optional 1 and OptionalList 2.
Option Strict On
Option Explicit On
Option Infer On

Namespace References
Public Enum RepeatableType
  One
  [Optional]
  OptionalList
End Enum
End Namespace
