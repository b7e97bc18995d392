Imports RalvaRel.Navgate.Parsing.CALObject
Imports RalvaRel.Navgate.Parsing.CALObject.Elements
Imports RalvaRel.Navgate.Parsing.CALObject.Properties
Imports RalvaRel.Navgate.Parsing.CALObject.Sections
Imports RalvaRel.Navgate.Parsing.Events
Imports RalvaRel.Navgate.Parsing.Identification
Imports RalvaRel.Navgate.Parsing.References
Imports RalvaRel.Navgate.Parsing.References.Entities

Partial Friend NotInheritable Class ObjectEntry

#Region "Data"

    ''' <summary>
    ''' The name of the object. Not yet known, it is asked of the host once.
    ''' </summary>
    Public Function GetName() As String
        If Me._objectName Is Nothing AndAlso Me._objectNo <> 0 AndAlso Not Me._nameRequested Then
            Me._nameRequested = True
            Dim request As New InfoRequestEventArgs(InfoRequestType.ObjectName, Me._objectType, Me._objectNo)
            Dim name As String = ParseEvents.ObjectName(request)
            If request.DelayedAnswer Then
                Me._nameRequested = False
                ReferenceManager.WaitForAnswer = True
            ElseIf name <> "" Then
                Me._objectName = name
            End If
        End If
        Return Me._objectName
    End Function

    ''' <summary>
    ''' The caption property of the object.
    ''' </summary>
    Public ReadOnly Property Caption As PropertyCaption
        Get
            Return Me._caption
        End Get
    End Property

    ''' <summary>
    ''' The table behind the object, 0 for none.
    ''' </summary>
    Public ReadOnly Property TableNo As Integer
        Get
            Return Me._number
        End Get
    End Property

    ''' <summary>
    ''' The snapshot of the object.
    ''' </summary>
    Public ReadOnly Property Snapshot As ObjectEntity
        Get
            Return Me._entity
        End Get
    End Property

    ''' <summary>
    ''' True when the object is known or cached.
    ''' </summary>
    Public ReadOnly Property IsLoaded As Boolean
        Get
            Return Me._isLoaded
        End Get
    End Property

    ''' <summary>
    ''' True when the object was looked up and does not exist.
    ''' </summary>
    Public ReadOnly Property IsEmpty As Boolean
        Get
            Return Me._isEmpty
        End Get
    End Property

#End Region

#Region "Load"

    ''' <summary>
    ''' Fetches the object once: a table from NodeCache, otherwise its C/AL code from the host
    ''' (ParseEvents.InfoRequest), which is read and stored. While the host has not answered yet,
    ''' ReferenceManager.WaitForAnswer holds the tree back and the next load asks again; no code
    ''' means the object does not exist.
    ''' </summary>
    Public Sub Load()
        If Me._isLoaded OrElse Me._isEmpty Then Return
        If Me._objectNo = 0 Then
            Me._isEmpty = True
            Return
        End If
        If Me._objectType = ObjectType.Table AndAlso NodeCache.Contains(Me._objectNo) Then
            Dim node As TableNode = NodeCache.Node(Me._objectNo)
            Me._objectName = node.Name
            Me._publicMembers = node.Members()
            Me._keys = node.Keys
            Me._entity = NewEntity(Me._objectType, Me._objectNo, node.Name, Me._publicMembers)
            Me._number = Me._objectNo
            Me._isLoaded = True
            Return
        End If
        Dim request As New InfoRequestEventArgs(InfoRequestType.CALCode, Me._objectType, Me._objectNo)
        Dim code As String = ParseEvents.GetCALCode(request)
        If request.DelayedAnswer Then
            ReferenceManager.WaitForAnswer = True
            Return
        End If
        If String.IsNullOrEmpty(code) Then
            Me._isEmpty = True
            Return
        End If
        Dim reader As New Conversion.ObjReader
        reader.CALCode = New SourceCursor(code).CALCode
        Dim objs = New Conversion.CALCodeToObj().Objs(reader)
        For Each obj In objs
            If obj.ObjectType = Me._objectType AndAlso obj.ObjectNo = Me._objectNo Then
                Store(obj)
                Return
            End If
        Next
        Me._isEmpty = True
    End Sub

    ''' <summary>
    ''' Stores a snapshot of a parsed object: entity, public members (fields and global procedures),
    ''' keys, caption and table no. (a table's own, otherwise its source table). A table also goes
    ''' into NodeCache.
    ''' </summary>
    Public Sub Store(obj As Obj)
        Dim node As New TableNode With {.Name = obj.Name, .TableNo = obj.ObjectNo}
        Me._objectName = obj.Name
        Me._publicMembers = New Members
        Me._keys = New KeyCollection
        node.Keys = Me._keys
        For Each section As ISection In obj.Sections
            For Each element As IElement In section.Elements
                If section.SectionId = SectionType.Fields AndAlso TypeOf element Is ElementField Then
                    Dim field As ElementField = DirectCast(element, ElementField)
                    Dim entity As New FieldEntity With {.Name = field.Name, .Field = field, .EntityType = EntityType.Field, .ReturnValue = field.DataType(), .ObjectType = obj.ObjectType, .ObjectNo = obj.ObjectNo}
                    Me._publicMembers.AddEntity(field.Name, entity)
                    node.Fields.Add(New FieldEntry With {.Name = field.Name, .Value = entity.ReturnValue, .Field = field})
                ElseIf section.SectionId = SectionType.Keys Then
                    Dim key As New EntityKey With {.Name = element.Name, .EntityType = EntityType.Key, .ObjectType = obj.ObjectType, .ObjectNo = obj.ObjectNo}
                    For Each fieldName In Split(element.Name, ",")
                        key.Fields.Add(New Field With {.Name = Trim(fieldName)})
                    Next
                    Me._keys.Keys.Add(key)
                End If
            Next
        Next
        For Each procedure As Procedure In obj.Procedures
            If Not procedure.Local Then Me._publicMembers.AddEntity(procedure.Name, ObjectEntities.ToEntity(obj, procedure))
        Next
        For Each objectProperty In obj.Properties
            If TypeOf objectProperty Is PropertyCaption Then Me._caption = DirectCast(objectProperty, PropertyCaption)
        Next
        Me._entity = NewEntity(obj.ObjectType, obj.ObjectNo, obj.Name, Me._publicMembers)
        Dim source As TableReferenceProperty = obj.Properties.OfType(Of TableReferenceProperty)().FirstOrDefault()
        Me._number = If(obj.ObjectType = ObjectType.Table, obj.ObjectNo, If(source Is Nothing, obj.TableNo, source.TableNo))
        Me._isLoaded = True
        Me._isEmpty = False
        If obj.ObjectType = ObjectType.Table Then NodeCache.Add(node)
    End Sub

    Private Shared Function NewEntity(objectType As Integer, objectNo As Integer, name As String, members As Members) As ObjectEntity
        Return New ObjectEntity With {.Name = name, .EntityType = EntityType.Object, .ObjectType = objectType, .ObjectNo = objectNo, .ReturnValue = New Value(objectType, objectNo), .Members = members}
    End Function

#End Region

End Class
