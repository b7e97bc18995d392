Namespace CALObject
''' <summary>
''' One object type of the specification: its id, its name, its sections and the properties its
''' objects may hold.
''' </summary>
Public NotInheritable Class ObjectDefinition
    Public Property Id As Integer
    Public Property Name As String
    Friend Property Sections As CALObject.Sections.SectionDefinitions = New CALObject.Sections.SectionDefinitions
    Friend Property IsLoaded As Boolean
    Friend Property PropertyContainerDefinition As CALObject.Properties.PropertyContainerDefinition

    Public Sub New(id As Integer, name As String)
        Me.Id = id
        Me.Name = name
    End Sub

    Public Overrides Function ToString() As String
        Return Name
    End Function
End Class
End Namespace
