Imports RalvaRel.Navgate.Parsing.CALObject
Imports RalvaRel.Navgate.Parsing.Parsing

''' <summary>
''' Prepares an object before it is checked.
''' </summary>
Friend NotInheritable Class Sentinel

    Private Sub New()

    End Sub

    ''' <summary>
    ''' Fills ActiveParseObject.Globals (variables, procedures, system functions) and Bg. May set
    ''' parser.Ready to skip the object.
    ''' </summary>
    Friend Shared Sub Prepare(parser As Parser, obj As Obj)
        Throw New NotImplementedException("[P3]")
    End Sub

End Class
