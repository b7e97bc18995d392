Imports RalvaRel.Navgate.Parsing.CALObject
Imports RalvaRel.Navgate.Parsing.References.Entities

Namespace Identification

    ''' <summary>
    ''' What a token stands for: the entity it is bound to and the value it yields.
    ''' </summary>
    Public NotInheritable Class Identity

        Private mEntity As IEntity
        Private mReturnValue As Value

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Takes the instance and its entity. A missing instance gives an identity without entity.
        ''' </summary>
        Public Sub New(inst As Instance)
            Me.Instance = inst
            If inst IsNot Nothing Then
                Me.Entity = inst.Entity
            End If
        End Sub

        ''' <summary>
        ''' The instance the identity was made from, when it was made from one.
        ''' </summary>
        Public Property Instance As Instance

        Public Property Entity As IEntity
            Get
                Return mEntity
            End Get
            Set(value As IEntity)
                mEntity = value
            End Set
        End Property

        ''' <summary>
        ''' A value set here wins; otherwise the return value of the entity is used.
        ''' </summary>
        Public Property ReturnValue As Value
            Get
                If mReturnValue Is Nothing AndAlso mEntity IsNot Nothing Then
                    Return mEntity.ReturnValue
                End If
                Return mReturnValue
            End Get
            Set(value As Value)
                mReturnValue = value
            End Set
        End Property

        ''' <summary>
        ''' A shallow copy: the clone shares the entity and the value object.
        ''' </summary>
        Public Function Clone() As Identity
            Dim copy As New Identity
            copy.mEntity = mEntity
            copy.mReturnValue = mReturnValue
            Return copy
        End Function

    End Class

End Namespace
