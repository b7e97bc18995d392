Imports System.Xml
Imports RalvaRel.Navgate.Parsing
Imports RalvaRel.Navgate.Parsing.CALObject.Properties
Namespace Global.___codefort

    ''' <summary>
    ''' Reads and writes the value of one property in the XML export. A subclass exists per kind of
    ''' property value.
    ''' </summary>
    Friend MustInherit Class PropertyWrapper
        Implements IXmlPersistable

        ''' <summary>
        ''' The wrapped property.
        ''' </summary>
        Protected gj As IProperty

#Region " Construction/Destruction "

        Protected Sub New(ByVal prop2 As IProperty)
            gj = prop2
        End Sub

#End Region

#Region " IXmlPersistable "

        Public Overridable Sub ReadXml(reader As XmlReader, depth As Integer) Implements IXmlPersistable.ReadXml
            Throw New NotImplementedException("[P5]")
        End Sub

        Public Overridable Sub WriteXml(writer As XmlWriter) Implements IXmlPersistable.WriteXml
            Throw New NotImplementedException("[P5]")
        End Sub

        Public Overridable Property JJ As String Implements IXmlPersistable.JJ
            Get
                Throw New NotImplementedException("[P5]")
            End Get
            Set(value As String)
                Throw New NotImplementedException("[P5]")
            End Set
        End Property

#End Region

    End Class

End Namespace
