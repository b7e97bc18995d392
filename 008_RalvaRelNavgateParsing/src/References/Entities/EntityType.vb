' Kinds of entity a reference can point to, numbered implicitly from Object at 0.
Option Strict On
Option Explicit On
Option Infer On

Namespace References.Entities
''' <summary>
''' The enties the referance
''' </summary>
Public Enum EntityType

  [Object]
  Trigger
  Key
  Field
  GlobalProcedure
  LocalProcedure
  GlobalVariable
  LocalVariable
  MemberFunction
  Parameter
  ExitValue
  Command
  Control
  [Property]
  GlobalOption
  SystemFunction

  ''' <summary>
  ''' The blank line leaves numbering unchanged, so DataItem is 16 and SystemGroup 19.
  ''' </summary>
  DataItem
  ObjectCommand
  [Event]
  SystemGroup

End Enum
End Namespace
