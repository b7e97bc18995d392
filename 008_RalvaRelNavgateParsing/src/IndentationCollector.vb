' Records the objects entered while parsing: each AddObject call appends an object indentation
' carrying its identity and raises the depth by one.
Imports System.Collections.ObjectModel
Imports RalvaRel.Navgate.Parsing.Identification
Imports RalvaRel.Navgate.Parsing.Parsing

Partial Friend NotInheritable Class IndentationCollector

    Private indentationList As Collection(Of Indentation)
    Private depthValue As Integer

    Public Sub New()
        Indentations = New Collection(Of Indentation)()
        ' Starting at -1 means the first AddObject brings the depth to 0.
        Depth = -1
    End Sub

    Public Sub AddObject(identification As Identity)
        Dim item As New Indentation()
        Depth += 1
        item.IndentType = IndentType.[Object]
        item.Identity = identification
        Indentations.Add(item)
    End Sub

End Class
