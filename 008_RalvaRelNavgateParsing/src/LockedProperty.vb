' A property kind with no members of its own, behaving exactly as PropertyBase.
Imports RalvaRel.Navgate.Parsing.CALObject.Properties

Friend NotInheritable Class LockedProperty
    Inherits PropertyBase

End Class
