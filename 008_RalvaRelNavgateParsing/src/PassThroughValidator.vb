' A property type that adds no checks of its own.
Imports RalvaRel.Navgate.Parsing.CALObject.Properties

Friend NotInheritable Class PassThroughValidator

	Inherits PropertyBase

End Class
