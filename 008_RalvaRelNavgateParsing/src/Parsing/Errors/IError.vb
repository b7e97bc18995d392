' An error that reports whether it can correct itself, offers AutoCorrect and returns its property
' container.
Option Strict On
Option Explicit On
Option Infer On


Imports RalvaRel.Navgate.Parsing.CALObject.Properties

Namespace Parsing.Errors
Public Interface IError

  ReadOnly Property CanAutoCorrect() As Boolean

  Sub AutoCorrect()

  Function PropertyContainer() As IPropertyContainer

End Interface
End Namespace
