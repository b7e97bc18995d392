' Kinds of calculation formula, numbered implicitly from Sum at 0 to Lookup at 6.
Namespace CALObject
Public Enum CalcFormulaType
  Sum
  Average
  Exist
  Count
  Min
  Max
  Lookup
End Enum
End Namespace
