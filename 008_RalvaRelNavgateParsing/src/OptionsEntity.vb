Imports RalvaRel.Navgate.Parsing.References.Entities

''' <summary>
''' A system function looked up by name in SystemFunctionManager.FunctionsByName.
''' </summary>
Friend NotInheritable Class OptionsEntity
    Inherits EntityBase

End Class
