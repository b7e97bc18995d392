Imports RalvaRel.Navgate.Parsing.CALObject
Imports RalvaRel.Navgate.Parsing.Compiler
Imports RalvaRel.Navgate.Parsing.Compiler.SyntaxNodes
Imports RalvaRel.Navgate.Parsing.Compiler.Tokens
Imports RalvaRel.Navgate.Parsing.References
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

        ''' <summary>
        ''' Binds the token to the field of the table that it names. A table whose fields are not
        ''' known gives nothing to check against and counts as found.
        ''' </summary>
        Friend Shared Function FindFieldByName(tableNo As Integer, token As IToken) As Boolean
            Dim members As Members = ReferenceManager.GetPublicMembers(ObjectType.Table, tableNo)
            If members Is Nothing Then Return True
            Dim entity As IEntity = members.FindEntity(token.Text)
            If entity Is Nothing OrElse entity.EntityType <> EntityType.Field Then Return False
            BindEntity(entity, token)
            Return True
        End Function

        ''' <summary>
        ''' Binds the token to the table that its text names, by name or by number.
        ''' </summary>
        Friend Shared Function ResolveTableReference(token As IToken) As Boolean
            Dim tableNo As Integer = ReferenceManager.ObjectNoOfInputName(ObjectType.Table, token.Text)
            If tableNo = 0 Then Return False
            Return BindObject(ObjectType.Table, tableNo, token)
        End Function

        ''' <summary>
        ''' True when the text is the name of a known table.
        ''' </summary>
        Friend Shared Function IsTableName(text As String) As Boolean
            Return Not String.IsNullOrEmpty(text) AndAlso ReferenceManager.HasCachedObject(ObjectType.Table, text)
        End Function

        ''' <summary>
        ''' Binds the token, whose text is an object number, to that object when it exists.
        ''' </summary>
        Friend Shared Function TryBindObjectNumber(objectType As Integer, token As IToken) As Boolean
            If Not IsNumeric(token.Text) Then Return False
            Return BindObject(objectType, CInt(token.Text), token)
        End Function

        Private Shared Function BindObject(objectType As Integer, objectNo As Integer, token As IToken) As Boolean
            Dim entity As IEntity = ReferenceManager.GetObjectSnapshot(objectType, objectNo)
            If entity Is Nothing Then Return False
            BindEntity(entity, token)
            Return True
        End Function

#End Region

#Region "Objects, instances and entities"

        Friend Shared Sub BindInstanceMember(globals As Instances, obj As Obj, token As IToken)
            Dim found As Instance = globals.Instances(token.Text)
            If found IsNot Nothing Then BindEntity(found.Entity, token)
        End Sub

        Friend Shared Sub BindObjectReference(obj As Obj, token As IToken)
            BindObject(obj.ObjectType, obj.ObjectNo, token)
        End Sub

        Friend Shared Sub BindEntity(entity As IEntity, token As IToken)
            token.Identity.Entity = entity
        End Sub

#End Region

#Region "Code"

        ''' <summary>
        ''' Binds a name of the code. A member name (after a period) is looked up in what the
        ''' designator before it stands for, and carries the designator as its instance; a first name
        ''' in the with and data item scopes, innermost first, then in the locals and the globals. A
        ''' first name found nowhere is reported, and so is a member name where all the members of the
        ''' designator are known.
        ''' </summary>
        Friend Shared Sub Assign(cu As CompileUnit, token As IToken)
            Dim glued As SyntaxNodeGlued = TryCast(cu.CurrentNode, SyntaxNodeGlued)
            Dim entity As IEntity
            If glued IsNot Nothing AndAlso glued.GlueToken IsNot Nothing Then
                If glued.GlueToken.Id = TokenId.DoubleColon Then Return
                Dim designator As Identity = glued.ParentNode.NodeToken.Identity
                Dim known As Boolean
                entity = FindMember(designator, token.Text, known)
                If entity IsNot Nothing Then
                    BindEntity(entity, token)
                    If designator.Entity IsNot Nothing Then token.Identity.Instance = New Instance With {.Name = designator.Entity.Name, .Entity = designator.Entity}
                ElseIf known Then
                    cu.AddMessage(token, String.Format(ErrorLang.UnknownIdentifier, token.Text))
                End If
                Return
            End If
            Dim layers = cu.ActiveParseObject.Scope.Indentations
            For i As Integer = layers.Count - 1 To 0 Step -1
                If layers(i).Temporary Then Continue For
                entity = FindMember(layers(i).Identity, token.Text)
                If entity IsNot Nothing Then
                    BindEntity(entity, token)
                    Return
                End If
            Next
            Dim found As Instance = cu.Locals.Instances(token.Text)
            If found Is Nothing Then found = cu.ActiveParseObject.Globals.Instances(token.Text)
            If found IsNot Nothing Then
                BindEntity(found.Entity, token)
            Else
                cu.AddMessage(token, String.Format(ErrorLang.UnknownIdentifier, token.Text))
            End If
        End Sub

        ''' <summary>
        ''' Binds the loop variable of a for statement.
        ''' </summary>
        Friend Shared Sub AssignLoopVariable(cu As CompileUnit, token As IToken)
            If token.Id = TokenId.Identifier Then Assign(cu, token)
        End Sub

        ''' <summary>
        ''' The member of what the identity stands for: a member of its entity, a public member of
        ''' the object its value refers to, or a member of its value type from the specification.
        ''' known tells whether the specification lists members of the value type and the object's
        ''' members, where it refers to one, are known.
        ''' </summary>
        Private Shared Function FindMember(identity As Identity, name As String, Optional ByRef known As Boolean = False) As IEntity
            If identity Is Nothing Then Return Nothing
            Dim found As IEntity = Nothing
            If identity.Entity IsNot Nothing Then found = identity.Entity.GetAnyMember(name)
            Dim value As Value = identity.ReturnValue
            If found IsNot Nothing OrElse value Is Nothing Then Return found
            Dim typeMembers As Members = SystemFunctionManager.GetMembersByValueType(value.ValueType)
            known = typeMembers IsNot Nothing
            If value.ObjectNo <> 0 AndAlso value.ValueType > ValueType.None AndAlso value.ValueType < ValueType.Action Then
                Dim objectMembers As Members = ReferenceManager.GetPublicMembers(CInt(value.ValueType), value.ObjectNo)
                If objectMembers IsNot Nothing Then found = objectMembers.FindEntity(name)
                known = known AndAlso objectMembers IsNot Nothing
            End If
            If found Is Nothing AndAlso typeMembers IsNot Nothing Then found = typeMembers.FindEntity(name)
            Return found
        End Function

#End Region

    End Class

End Namespace
