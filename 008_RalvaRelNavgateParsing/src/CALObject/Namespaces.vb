' Holds a list of XML namespace entries, each with a prefix and a value, and turns them into text
' or reads them back from text. ToXmlString joins the HTML-escaped entries with
' Is_NamespaceSeparator. ParseText splits text into prefix and value parts.
Imports RalvaRel.Navgate.Parsing.Compiler
Imports RalvaRel.Navgate.Parsing.Parsing
Imports RalvaRel.Navgate.Parsing.Navigate
Imports System.Collections.ObjectModel
Imports System.Text
Imports RalvaRel.Navgate.Parsing.CALObject.Properties

Namespace CALObject

    Public NotInheritable Class Namespaces

#Region "Members/Properties"

        Public Property XmlNamespaces() As New Collection(Of XmlNamespace)

#End Region

#Region "Methods"

        ''' <summary>
        ''' Puts the separator only between entries, so no entries give an empty string.
        ''' </summary>
        Friend Function ToXmlString() As String
            Dim txt As New StringBuilder
            Dim first As Boolean = True
            For Each entry As XmlNamespace In XmlNamespaces
                If Not first Then txt.Append(Is_NamespaceSeparator)
                txt.Append(entry.ToString.HtmlEscape())
                first = False
            Next
            Return txt.ToString
        End Function

        ''' <summary>
        ''' Adds entries to the existing collection without clearing it first, so calling it twice
        ''' keeps the earlier entries.
        ''' </summary>
        Friend Sub ParseText(ByVal text As String)
            Dim reader As New PropReader(text, New Location)
            Dim first As Boolean = True
            Dim entry As XmlNamespace
            While Not reader.Eos
                ' Skips the separator character before every entry except the first.
                If Not first Then reader.OffSet += 1
                entry = New XmlNamespace()
                entry.Prefix = reader.ReadTill(61)
                ' Skips the delimiter that ended the prefix, so GetEscaped starts on the value.
                reader.OffSet += 1
                entry.Value = reader.GetEscaped(34, 59)
                XmlNamespaces.Add(entry)
                first = False
            End While
        End Sub

#End Region

    End Class

End Namespace
