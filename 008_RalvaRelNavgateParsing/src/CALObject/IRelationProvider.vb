Option Strict On
Option Explicit On
Option Infer On

Namespace CALObject
''' <summary>   implemented by <see cref="Elements.IElement"/>.
''' A <see cref="Elements.IElement"/> doesent necesserely have to contain a Related table, for example Variables.
''' Also a Related and filter table doesn't need to be implemented right now - this should change
''' at some time in the future.  </summary>
Public Interface IRelationProvider

  ''' <summary>
  ''' Table numbers are plain Integers. Elements without a related or filter table still implement
  ''' both functions.
  ''' </summary>
  Function RelatedTableNo() As Integer

  Function FilterTableNo() As Integer

End Interface

End Namespace
