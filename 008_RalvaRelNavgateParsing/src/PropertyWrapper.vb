Imports System.Xml
Imports RalvaRel.Navgate.Parsing.CALObject.Properties

''' <summary>
''' Reads and writes the value of one property in the XML export as its C/AL text. A subclass
''' reads a kind of value that the export writes in another form.
''' </summary>
Friend Class PropertyWrapper
    Implements IXmlPersistable

    ''' <summary>
    ''' The wrapped property.
    ''' </summary>
    Protected mProperty As IProperty

#Region " Construction/Destruction "

    Public Sub New(ByVal prop2 As IProperty)
        mProperty = prop2
    End Sub

#End Region

#Region " IXmlPersistable "

    ''' <summary>
    ''' Reads the value from the text of the property's element, as the code of a procedure is
    ''' read, and moves the reader past the element and the whitespace after it.
    ''' </summary>
    Public Overridable Sub ReadXml(reader As XmlReader, depth As Integer) Implements IXmlPersistable.ReadXml
        reader.Read()
        If reader.NodeType = XmlNodeType.Text Then
            XmlValue = reader.Value
            reader.Read()
            reader.Read()
        End If
        reader.Read()
    End Sub

    ''' <summary>
    ''' Writes the value as the text of the element the writer is in.
    ''' </summary>
    Public Overridable Sub WriteXml(writer As XmlWriter) Implements IXmlPersistable.WriteXml
        writer.WriteString(XmlValue)
    End Sub

    ''' <summary>
    ''' The value as the property's C/AL text; setting it parses the text.
    ''' </summary>
    Public Overridable Property XmlValue As String Implements IXmlPersistable.XmlValue
        Get
            Return mProperty.Text
        End Get
        Set(value As String)
            mProperty.Text = value
            mProperty.ParseText()
        End Set
    End Property

#End Region

End Class

