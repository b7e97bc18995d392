Imports RalvaRel.Navgate.Parsing.CALObject

Partial Friend NotInheritable Class ObjectEntry

#Region "Data"

    ''' <summary>
    ''' The name of the object, Nothing until it is known.
    ''' </summary>
    Public Function GetName() As String
        Return Me._objectName
    End Function

    ''' <summary>
    ''' The caption property of the object.
    ''' </summary>
    Public ReadOnly Property Caption As RalvaRel.Navgate.Parsing.CALObject.Properties.PropertyCaption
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
    Public ReadOnly Property apk As ObjectEntity
        Get
            Return Me._entity
        End Get
    End Property

    ''' <summary>
    ''' True when the object is known or cached.
    ''' </summary>
    Public ReadOnly Property dkX As Boolean
        Get
            Return Me._flag1
        End Get
    End Property

    ''' <summary>
    ''' True when the object was looked up and does not exist.
    ''' </summary>
    Public ReadOnly Property IsEmpty As Boolean
        Get
            Return Me._flag2
        End Get
    End Property

#End Region

#Region "Load"

    ''' <summary>
    ''' Fetches the object through the host or the cache.
    ''' </summary>
    Public Sub Load()
        Throw New NotImplementedException("[P3]")
    End Sub

    ''' <summary>
    ''' Stores a snapshot of a parsed object: entity, public members, keys, caption and table no.
    ''' </summary>
    Public Sub apm(obj As Obj)
        Throw New NotImplementedException("[P3]")
    End Sub

#End Region

End Class
