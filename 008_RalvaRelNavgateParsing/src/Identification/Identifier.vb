Imports RalvaRel.Navgate.Parsing.CALObject
Imports RalvaRel.Navgate.Parsing.Compiler
Imports RalvaRel.Navgate.Parsing.Compiler.Tokens
Imports RalvaRel.Navgate.Parsing.References.Entities

Namespace Identification

    ''' <summary>
    ''' Binds tokens to entities by setting token.Identity.Entity. The Boolean functions report
    ''' whether the binding succeeded.
    ''' </summary>
    Friend NotInheritable Class Identifier

        Private Sub New()

        End Sub

#Region "Fields and tables"

        Friend Shared Function FindFieldByName(tableNo As Integer, token As IToken) As Boolean
            Throw New NotImplementedException("[P3]")
        End Function

        Friend Shared Function ResolveTableReference(token As IToken) As Boolean
            Throw New NotImplementedException("[P3]")
        End Function

        Friend Shared Function IsTableName(text As String) As Boolean
            Throw New NotImplementedException("[P3]")
        End Function

        Friend Shared Function TryBindObjectNumber(objectType As Integer, token As IToken) As Boolean
            Throw New NotImplementedException("[P3]")
        End Function

#End Region

#Region "Objects, instances and entities"

        Friend Shared Sub BindInstanceMember(globals As Instances, obj As Obj, token As IToken)
            Throw New NotImplementedException("[P3]")
        End Sub

        Friend Shared Sub BindObjectReference(obj As Obj, token As IToken)
            Throw New NotImplementedException("[P3]")
        End Sub

        Friend Shared Sub BindEntity(entity As IEntity, token As IToken)
            token.Identity.Entity = entity
        End Sub

#End Region

#Region "Code"

        Friend Shared Sub Assign(cu As CompileUnit, token As IToken)
            Throw New NotImplementedException("[P3]")
        End Sub

        ''' <summary>
        ''' Binds the loop variable of a for statement.
        ''' </summary>
        Friend Shared Sub ajo(cu As CompileUnit, token As IToken)
            Throw New NotImplementedException("[P3]")
        End Sub

#End Region

    End Class

End Namespace
