' An empty property type that adds nothing to what PropertyBase provides.
Imports RalvaRel.Navgate.Parsing.CALObject.Properties

Friend NotInheritable Class BlankProperty
    Inherits PropertyBase

End Class
