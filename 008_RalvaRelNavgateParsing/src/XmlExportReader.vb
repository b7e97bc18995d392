Imports System.Xml
Imports RalvaRel.Navgate.Parsing.CALObject

''' <summary>
''' Reads the parts of an XML export that are not properties.
''' </summary>
Friend NotInheritable Class XmlExportReader

    Private Sub New()

    End Sub

    ''' <summary>
    ''' Reads one caption element into caption and moves the reader past it.
    ''' </summary>
    Friend Shared Sub ReadCaption(caption As Caption, reader As XmlReader)
        ' Read like an option, by the position of its attributes: the language code, then the
        ' text. The two reads after it assume a caption element with no children.
        reader.MoveToAttribute(0)
        caption.LanguageCode = reader.Value
        reader.MoveToAttribute(1)
        caption.Value = reader.Value
        reader.Read()
        reader.Read()
    End Sub

End Class
