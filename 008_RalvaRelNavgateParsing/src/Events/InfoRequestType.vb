' Kinds of information request, numbered explicitly from 1 to 4.
Option Strict On
Option Explicit On
Option Infer On

Namespace Events
Public Enum InfoRequestType

  ObjectNo = 1

  ObjectName = 2

  CALCode = 3

  ObjectNoOfInputName = 4

End Enum
End Namespace
