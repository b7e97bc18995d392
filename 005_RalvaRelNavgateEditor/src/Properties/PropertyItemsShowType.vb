' Lists the modes for which property items are shown: all, most used, or filled.
Namespace Properties
Public Enum PropertyItemsShowType
  All
  MostUsed
  Filled
End Enum
End Namespace
