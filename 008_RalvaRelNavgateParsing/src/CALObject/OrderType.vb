' Sort orders with explicit values, so 0, the enum default, names no member.
Namespace CALObject
Public Enum OrderType
  Descending = 1
  Ascending = 2
End Enum
End Namespace
