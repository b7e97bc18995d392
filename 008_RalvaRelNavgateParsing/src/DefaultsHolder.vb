Imports System.Xml
Imports RalvaRel.Navgate.Parsing.CALObject

''' <summary>
''' Reads the parts of an XML export that are not properties.
''' </summary>
Friend NotInheritable Class DefaultsHolder

    Private Sub New()

    End Sub

    ''' <summary>
    ''' Reads one caption element into caption and moves the reader past it.
    ''' </summary>
    Friend Shared Sub ave(caption As Caption, reader As XmlReader)
        Throw New NotImplementedException("[P5]")
    End Sub

End Class
