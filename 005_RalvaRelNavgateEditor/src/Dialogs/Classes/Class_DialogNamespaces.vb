' Lets a dialog edit XML namespace prefixes and values. The constructor copies each namespace out
' of a PropertyNamespace into an editable DialogNamespace row, and XmlNamespaces rebuilds a new
' Namespaces object from the rows. Rows are turned into XmlNamespace objects without any checks.
Imports System.Collections.ObjectModel
Namespace Dialogs.Classes
    Public NotInheritable Class DialogNamespaces
        ''' <summary>
        ''' Dereferences propertyXmlNamespace.Namespaces directly, so the argument must not be
        ''' Nothing.
        ''' </summary>
        Public Sub New(ByVal propertyXmlNamespace As Parsing.CALObject.Properties.PropertyNamespace)
            NamespaceItems = New ObservableCollection(Of DialogNamespace)
            For Each namespacev In propertyXmlNamespace.Namespaces.XmlNamespaces
                Me.NamespaceItems.Add(New DialogNamespace(namespacev))
            Next
        End Sub
        Public Function XmlNamespaces() As Parsing.CALObject.Namespaces
            Dim result As New Parsing.CALObject.Namespaces
            For Each item In NamespaceItems
                Dim newNamespace As Parsing.CALObject.XmlNamespace = item.XmlNamespace
                If IsNothing(newNamespace) = False Then
                    result.XmlNamespaces.Add(newNamespace)
                End If
            Next
            Return result
        End Function
        Public Property NamespaceItems As ObservableCollection(Of DialogNamespace)
    End Class
    Public NotInheritable Class DialogNamespace
        Public Sub New()
        End Sub
        Public Sub New(ByVal xmlNamespace As Parsing.CALObject.XmlNamespace)
            Prefix = xmlNamespace.Prefix
            Value = xmlNamespace.Value
        End Sub
        ''' <summary>
        ''' Copies Prefix and Value as they are, so a blank row still becomes an XmlNamespace with
        ''' empty parts.
        ''' </summary>
        Public Function XmlNamespace() As Parsing.CALObject.XmlNamespace
            Dim result As New Parsing.CALObject.XmlNamespace
            result.Prefix = Prefix
            result.Value = Value
            Return result
        End Function
        Public Property Prefix As String
        Public Property Value As String
    End Class
End Namespace
