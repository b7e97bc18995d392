Imports RalvaRel.Navgate.Parsing
Imports RalvaRel.Navgate.Parsing.CALObject
Imports RalvaRel.Navgate.Parsing.CALObject.Properties
Imports RalvaRel.Navgate.Parsing.CALObject.Sections

''' <summary>
''' Loading the shipped specification fills the object, property and section registries.
''' </summary>
Public Class SpecificationTests

    <Fact>
    Public Sub ShippedSpecificationLoadsDefinitions()
        ' The registries read the Specification.xml copied beside the test assembly, so this path
        ' must be set before the lookups below.
        Settings.SpecificationFile = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Specification.xml")
        ' The definition found for Table's id reports that same id.
        Assert.Equal(ObjectType.Table, ObjectType.GetById(ObjectType.Table).Id)
        Assert.NotNull(ObjectType.GetById(ObjectType.Page))
        Assert.NotNull(PropertyType.GetById(PropertyType.CalcFormula))
        Assert.Equal("yVZS[L", SectionType.GetById(SectionType.Fields))
    End Sub

    <Fact>
    Public Sub ElementLookedUpBeforeAnyIsAddedIsFound()
        ' A domain of its own, where no specification is loaded yet.
        Dim domain = AppDomain.CreateDomain("Fresh", Nothing, AppDomain.CurrentDomain.SetupInformation)
        ' The finally block unloads the new domain even when the assertion inside it throws.
        Try
            ' DoCallBack runs LookUpField in the new domain, whose shared registries are separate
            ' from this domain's, where other tests may already have loaded them.
            domain.DoCallBack(AddressOf LookUpField)
        Finally
            AppDomain.Unload(domain)
        End Try
    End Sub

    Private Shared Sub LookUpField()
        ' SpecificationFile is never set in this domain, so the Field lookup must succeed on its
        ' own.
        Assert.Equal("Field", Elements.ElementType.GetById(Elements.ElementType.Field).Name)
    End Sub

End Class
