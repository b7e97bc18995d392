' Message kinds, where Error is 1, so the default 0 names nothing.
Option Strict On
Option Explicit On
Option Infer On

Namespace Parsing
Public Enum MessageType
  [Error] = 1
End Enum
End Namespace
