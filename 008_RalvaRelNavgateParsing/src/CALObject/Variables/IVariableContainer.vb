Option Strict On
Option Explicit On
Option Infer On

Imports RalvaRel.Navgate.Parsing.Conversion
Imports RalvaRel.Navgate.Parsing.CALObject.Sections
Imports System.Collections.ObjectModel

Namespace CALObject.Variables
''' <summary>
''' Defines an object with variables like <see cref="NavFunction"/> and <see cref="ObjectBase"/>.
''' </summary>
Public Interface IVariableContainer

  ''' <summary>
  ''' Return the variables for this object. This property is hidden due to the complexity regarding this method. The variables are collected  from different sources:
  ''' <list type="bullet"> 
  ''' <item type="PARAMETER">For <see cref="NavFunction"/> the parameters are needed  when generation the procedure header </item>
  ''' <item type="LOCALVARIABLE">For <see cref="NavFunction"/> the variables are used to store local variables. ie. local variables for functions/triggers </item>
  ''' <item type="GLOBALVARIABLE">For <see cref="ObjectBase"/> the variables are used asglobal variables for the object. ie. Codeunit and XmlPort.</item> 
  ''' </list> 
  '''  </summary>
  Property Variables() As Collection(Of Variable)

End Interface


''' <summary>
''' The members match the three sources in the Variables summary above, plus ExitValue.
''' GlobalVariable is 0, so an unset VariableType reads as global. Append new members to keep
''' existing values.
''' </summary>
Public Enum VariableType
  GlobalVariable
  Parameter
  ExitValue
  LocalVariable
  ''' <summary>   Parameters and local variables of a procedure read together.   </summary>
  ProcedureLocalParams
End Enum

End Namespace
