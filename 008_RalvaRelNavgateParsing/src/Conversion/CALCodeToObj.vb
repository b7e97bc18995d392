Imports System.Collections.ObjectModel
Imports RalvaRel.Navgate.Parsing.CALObject

Namespace Conversion

    ''' <summary>
    ''' Reads C/AL object text into the object model: object headers, object properties,
    ''' properties, the sections and elements of the specification, and the code (globals,
    ''' procedures, triggers, documentation).
    ''' </summary>
    Public NotInheritable Class CALCodeToObj

        Private mParseError As String

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Why reading stopped, or Nothing when the whole text was read.
        ''' </summary>
        Public Property ParseError As String
            Get
                Return mParseError
            End Get
            Set(value As String)
                mParseError = value
            End Set
        End Property

        ''' <summary>
        ''' The objects in the text of reader.
        ''' </summary>
        Public Function Objs(reader As ObjReader) As Collection(Of Obj)
            Throw New NotImplementedException("[P2]")
        End Function

    End Class

End Namespace
