Imports RalvaRel.Navgate.Parsing.Parsing

Namespace CALObject
''' <summary>   One prefix and namespace of a namespaces property.   </summary>
Public NotInheritable Class XmlNamespace

#Region "Properties"

    Public Property Prefix As String
    Public Property Value As String

#End Region

    ''' <summary>   The entry as Namespaces.ParseText reads it.   </summary>
    Public Overrides Function ToString() As String
        Return Prefix & Is_Equals & ParseFunctions.Escape(Value, Is_NamespaceSeparator)
    End Function

End Class
End Namespace
