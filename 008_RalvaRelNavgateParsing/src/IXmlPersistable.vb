Imports System.Xml

''' <summary>
''' Friend, so only this assembly can read or write objects through it.
''' </summary>
Friend Interface IXmlPersistable

  Sub ReadXml(reader As XmlReader, depth As Integer)

  Sub WriteXml(writer As XmlWriter)

  ''' <summary>
  ''' The raw value of an XML attribute, read into the object.
  ''' </summary>
  Property XmlValue As String

End Interface
