Imports System.Collections.ObjectModel
Imports RalvaRel.Navgate.Parsing
Namespace Global.___codefort

Partial Friend NotInheritable Class CalFileWriter

#Region " Methods "

    Private Sub AddObjectHeader(obj As CALObject.Obj)
        Throw New NotImplementedException("[P4]")
    End Sub

    Private Sub AddObjectProperties(obj As CALObject.Obj)
        Throw New NotImplementedException("[P4]")
    End Sub

    Private Sub AddVariables(variables As Collection(Of CALObject.Variables.Variable))
        Throw New NotImplementedException("[P4]")
    End Sub

    Private Sub AddProcedures(obj As CALObject.Obj)
        Throw New NotImplementedException("[P4]")
    End Sub

    Private Sub AddElements(section As CALObject.Elements.IElementContainer)
        Throw New NotImplementedException("[P4]")
    End Sub

#End Region

End Class
End Namespace
