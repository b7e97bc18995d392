' Permission object kinds with explicit, gapped numbers: 2, 4 and 7 have no member.
Option Strict On
Option Explicit On
Option Infer On

Namespace CALObject
Public Enum PermissionType
  TableData = 0
  Table = 1
  Report = 3
  Codeunit = 5
  XMLport = 6
  Page = 8
  Query = 9
  System = 10
End Enum
End Namespace
