Imports RalvaRel.Navgate.Parsing.CALObject
Imports RalvaRel.Navgate.Parsing.Identification
Imports RalvaRel.Navgate.Parsing.Parsing

Namespace References.Entities

    Public MustInherit Class EntityBase
        Implements IEntity

        Friend Property ObjectType As Integer Implements IEntity.ObjectType
        Friend Property ObjectNo As Integer Implements IEntity.ObjectNo

        Friend Property EntityType As EntityType Implements IEntity.EntityType
        Public Overridable Property Name As String Implements IEntity.Name
        Friend Overridable ReadOnly Property Id As Integer Implements IEntity.Id
            Get
                Return 0
            End Get
        End Property
        ''' <summary>
        ''' If there is a value associated with that object that can inserted. For a table than field value or field value
        ''' For a form that is a code name of the form.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Overridable ReadOnly Property InsertValue() As Value
            Get
                Return Nothing
            End Get
        End Property

        Public Overridable Property ReturnValue() As CALObject.Value Implements IEntity.ReturnValue
        ''' <summary>These are directly associated with a return value that uses the standard CAL configuration</summary>
        Friend Overridable Property ReturnValueName() As String
        ''' <summary>
        ''' Some objects can return either a result or no results at all. In this case the editor will be closed even if you try to request extra info.
        ''' </summary>
        ''' <remarks></remarks>
        Friend Overridable Property ReturnValueOptional() As Boolean
        ''' <summary>
        ''' This is used for representing the parameters of a method or trigger
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Parameters As Parameters Implements IEntity.Parameters

        ''' <summary>
        ''' Gets the details of the current member in terms of it's name, the object type, object number and it's form.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function ToString() As String
            Return String.Format(ParseFunctions.FormatString, CALObject.ObjectType.GetById(Me.ObjectType), ObjectNo, EntityType, Name)
        End Function

        Friend Overridable Property Members As Members
        Friend Overridable Property SystemMembers As Members Implements IEntity.SystemMembers

        Friend Overridable Function GetAnyMember(memberName As String) As IEntity Implements IEntity.GetAnyMember
            If IsNothing(memberName) Then
                Return Nothing
            End If

            Dim member As IEntity

            If Not IsNothing(Members) Then
                member = Me.Members.FindEntity(memberName)

                If Not IsNothing(member) Then
                    Return member
                End If
            End If

            If IsNothing(SystemMembers) Then
                Return Nothing
            End If

            member = SystemMembers.FindEntity(memberName)

            If Not IsNothing(member) Then
                Return member
            End If

            Return Nothing

        End Function

        Friend Function GetMember(memberName As String) As IEntity Implements IEntity.GetMember
            If IsNothing(Members) Then
                Return Nothing
            End If

            Return Me.Members.FindEntity(memberName)

        End Function

        Friend Function GetSystemMember(memberName As String) As IEntity Implements IEntity.GetSystemMember
            If IsNothing(SystemMembers) Then
                Return Nothing
            End If

            Return SystemMembers.FindEntity(memberName)

        End Function

        Friend Overridable ReadOnly Property MembersUnknown As Boolean
            Get
                Return False
            End Get
        End Property

        Friend Overridable ReadOnly Property HasGotOptions As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' A quick info is a full description of the current option.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overridable Function CompletionItemDescription() As String Implements IEntity.CompletionItemDescription
            Return String.Format("D" & ChrW(15) & "B" & ChrW(31) & "D" & ChrW(14) & "BD" & ChrW(13) & "BD" & ChrW(12) & "B", Description, ParseFunctions.EscapeName(Name), ParameterDescription, ReturnValueDescription)
        End Function

        ''' <summary>
        ''' Returns the default description for this item without parameter or return values.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Overridable Function Description() As String Implements IEntity.Description

            Return ""

        End Function

        ''' <summary>
        ''' Describes just the parameters of the current method or trigger. If no parameters, it returns an empty string.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Overridable Function ParameterDescription() As String Implements IEntity.ParameterDescription
            If IsNothing(Parameters) Then
                Return ""
            End If

            Return Parameters.Description

        End Function

        ''' <summary>
        ''' Returns the return value of the current value as a string
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Function ReturnValueDescription() As String Implements IEntity.ReturnValueDescription
            If Not IsNothing(ReturnValue) AndAlso ReturnValue.ValueType <> ValueType.None Then

                Dim returnValueText As String = ReturnValue.ToString

                If returnValueText <> "" Then
                    Return ChrW(31) & "^L" & ChrW(31) & returnValueText
                End If

            End If

            Return ""

        End Function

        ''' <summary>
        ''' Provides any extra info when calling the current entity as an instance eg. GLACC.Find.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Overridable Function ExtraQuickInfo(instance As Instance) As String Implements IEntity.ExtraQuickInfo
            Return Nothing
        End Function

        ''' <summary>
        ''' Just gets the description of the current instance. 
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Overridable Function InstanceQuickInfo() As String Implements IEntity.InstanceQuickInfo
            Dim quickInfo As New System.Text.StringBuilder()

            quickInfo.Append(Description() & ChrW(31))
            quickInfo.Append(ParseFunctions.EscapeName(Me.Name))
            quickInfo.Append(ReturnValueDescription())

            If Not IsNothing(ExtraQuickInfo(Nothing)) Then

                quickInfo.AppendFormat(String.Format("", ExtraQuickInfo(Nothing)))

            End If

            Return quickInfo.ToString()

        End Function

        Friend Property IsInstance() As Boolean

        ''' <summary>
        ''' Each type of object should have it's own unique object position for each word in their quickinfo.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Overridable Function ObjectPosition() As Navigate.ObjectPosition Implements IEntity.ObjectPosition
            Return Nothing
        End Function

    End Class

End Namespace
