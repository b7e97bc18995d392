' Filter kinds, numbered implicitly: Const is 0, Filter 1 and Field 2.
Namespace CALObject
Public Enum FilterType
  [Const]
  Filter
  Field
End Enum
End Namespace
