Imports System.Collections.ObjectModel
Imports RalvaRel.Navgate.Parsing.CALObject
Imports RalvaRel.Navgate.Parsing.CALObject.Variables
Imports RalvaRel.Navgate.Parsing.References.Entities

Namespace Identification

    ''' <summary>
    ''' The entities in the scope of a procedure: its parameters, its local variables and its
    ''' return value.
    ''' </summary>
    Friend NotInheritable Class ObjectEntities

        Public Sub New()

        End Sub

        ''' <summary>
        ''' One EntityVariable per variable of the procedure, in declaration order, followed by the
        ''' return value when the procedure has one. Returns Nothing without a procedure.
        ''' </summary>
        Friend Function GetEntities(obj As Obj, procedure As Procedure) As Collection(Of IEntity)
            If procedure Is Nothing Then Return Nothing

            Dim entities As New Collection(Of IEntity)
            If procedure.Variables IsNot Nothing Then
                For Each var As Variable In procedure.Variables
                    entities.Add(ToEntity(obj, var))
                Next
            End If
            If procedure.ExitValue IsNot Nothing Then
                entities.Add(ToEntity(obj, procedure.ExitValue))
            End If
            Return entities
        End Function

        ''' <summary>
        ''' A procedure of the object as an entity: its name, its return value and its parameters.
        ''' </summary>
        Friend Shared Function ToEntity(obj As Obj, procedure As Procedure) As IEntity
            Dim entity As New BasicEntity
            With entity
                .Name = procedure.Name
                .Procedure = procedure
                .EntityType = If(procedure.Local, EntityType.LocalProcedure, EntityType.GlobalProcedure)
                .ReturnValue = If(procedure.ExitValue Is Nothing, New Value(ValueType.None), procedure.ExitValue.Value)
                .Parameters = New References.Parameters
                .ObjectType = obj.ObjectType
                .ObjectNo = obj.ObjectNo
            End With
            For Each var As Variable In procedure.Variables
                If var.VariableType = VariableType.Parameter Then entity.Parameters.AddParameter(var.Name, var.Value, References.RepeatableType.One, False)
            Next
            Return entity
        End Function

        Friend Shared Function ToEntity(obj As Obj, var As Variable) As EntityVariable
            Dim entity As New EntityVariable
            With entity
                .Variable = var
                .Name = var.Name
                .ReturnValue = var.Value
                .EntityType = ToEntityType(var.VariableType)
                If obj IsNot Nothing Then
                    .ObjectType = obj.ObjectType
                    .ObjectNo = obj.ObjectNo
                End If
            End With
            Return entity
        End Function

        Private Shared Function ToEntityType(variableType As VariableType) As EntityType
            Select Case variableType
                Case VariableType.Parameter : Return EntityType.Parameter
                Case VariableType.ExitValue : Return EntityType.ExitValue
                Case VariableType.LocalVariable : Return EntityType.LocalVariable
                Case Else : Return EntityType.GlobalVariable
            End Select
        End Function

    End Class

End Namespace
