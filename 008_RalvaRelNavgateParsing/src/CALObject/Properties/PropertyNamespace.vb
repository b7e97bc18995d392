Namespace CALObject.Properties
''' <summary>   A property whose value is a list of XML namespaces (prefix and value).   </summary>
Public NotInheritable Class PropertyNamespace
    Inherits PropertyBase

    Public Property Namespaces As New Namespaces

    Friend Overrides Sub ParseText()
        Namespaces = New Namespaces
        Namespaces.ParseText(Text)
    End Sub

    ''' <summary>   Writes the entries as Namespaces.ParseText reads them.   </summary>
    Friend Overrides Sub RebuildText()
        Text = String.Join(Parsing.Is_NamespaceSeparator, Namespaces.XmlNamespaces.Select(Function(entry) entry.ToString()))
    End Sub

End Class
End Namespace
