Imports RalvaRel.Navgate.Parsing.CALObject
Imports RalvaRel.Navgate.Parsing.CALObject.Variables
Imports RalvaRel.Navgate.Parsing.Identification
Imports RalvaRel.Navgate.Parsing.Parsing
Imports RalvaRel.Navgate.Parsing.References
Imports RalvaRel.Navgate.Parsing.References.Entities

''' <summary>
''' Prepares an object before it is checked.
''' </summary>
Friend NotInheritable Class Sentinel

    Private Sub New()

    End Sub

    ''' <summary>
    ''' Fills ActiveParseObject.Globals (variables, procedures, data items, system functions) and TableNo,
    ''' the table of the object (a table's own, otherwise its source table), whose fields are then
    ''' in scope; DataItemTableNo, the table of the data item being checked, starts at it. Sets parser.Ready
    ''' to skip the object when Settings.Parsing is off.
    ''' </summary>
    Friend Shared Sub Prepare(parser As Parser, obj As Obj)
        parser.Ready = Not Settings.Parsing
        Dim active As ParseObject = parser.ActiveParseObject
        Dim globals As Instances = active.Globals
        active.TableNo = ReferenceManager.ResolveTableNo(obj.ObjectType, obj.ObjectNo)
        active.DataItemTableNo = active.TableNo
        For Each var As Variable In obj.Variables
            Add(globals, var.Name, ObjectEntities.ToEntity(obj, var))
        Next
        For Each procedure As Procedure In obj.Procedures
            Add(globals, procedure.Name, ObjectEntities.ToEntity(obj, procedure))
        Next
        For Each section In obj.Sections
            For Each element In section.Elements
                Dim dataItem As TableElement = TryCast(element, TableElement)
                If dataItem IsNot Nothing AndAlso Not String.IsNullOrEmpty(dataItem.TableName) Then
                    Dim entity As New BasicEntity With {.Name = dataItem.TableName, .TableNo = dataItem.TableNo, .EntityType = EntityType.DataItem, .ReturnValue = New Value(ObjectType.Table, dataItem.TableNo)}
                    Add(globals, dataItem.TableName, entity)
                End If
            Next
        Next
        For Each group In SystemFunctionManager.SystemFunctionsInScope.KeyedInstances.Values
            If group.Entity.SystemMembers IsNot Nothing Then
                For Each member In group.Entity.SystemMembers.Items.Values
                    Add(globals, member.Name, member)
                Next
            End If
        Next
        For Each group In SystemFunctionManager.SystemFunctions.KeyedInstances.Values
            Dim groupType As Integer = DirectCast(group.Entity, EntityBase).ObjectType
            If groupType = 0 OrElse groupType = obj.ObjectType Then Add(globals, group.Name, group.Entity)
        Next
        If active.TableNo <> 0 Then
            active.Scope.AddObject(New Identity With {.Entity = ReferenceManager.GetObjectSnapshot(ObjectType.Table, active.TableNo)})
        End If
    End Sub

    Private Shared Sub Add(globals As Instances, name As String, entity As IEntity)
        If String.IsNullOrEmpty(name) OrElse globals.KeyedInstances.ContainsKey(UCase(name)) Then Return
        globals.KeyedInstances.Add(UCase(name), New Instance With {.Name = name, .Entity = entity})
    End Sub

End Class
