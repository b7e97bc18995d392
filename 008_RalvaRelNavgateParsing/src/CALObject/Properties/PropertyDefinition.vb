Namespace CALObject.Properties
''' <summary>
''' One property kind of the specification: its id, its name, the kind of its value and, where the
''' value is a list of choices or holds sections, those.
''' </summary>
Public NotInheritable Class PropertyDefinition
    Public Property Id As Integer
    Public Property Name As String
    Public Property PropertyValueType As PropertyValueType
    Public Property ValueType As CALObject.ValueType
    Public Property Sections As CALObject.Sections.SectionDefinitions = New CALObject.Sections.SectionDefinitions
    Public Property Options As System.Collections.Specialized.StringCollection
    ''' <summary>   Options in upper case, for comparison.   </summary>
    Public Property UpperOptions As System.Collections.Specialized.StringCollection

    Public Sub New(id2 As Integer, name2 As String)
        Id = id2
        Name = name2
    End Sub
End Class
End Namespace
