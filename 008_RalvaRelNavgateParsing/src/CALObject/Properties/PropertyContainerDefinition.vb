Namespace CALObject.Properties
''' <summary>
''' The properties a kind of container may hold, in their C/AL order, as read from the
''' specification.
''' </summary>
Public NotInheritable Class PropertyContainerDefinition

#Region "Private Variables"
    Private mName As String
    Private mPluralName As String
    ''' <summary>
    ''' Ids keep their order of addition, and AddProperty lets none appear twice. GridProperties
    ''' walks this order.
    ''' </summary>
    Private mProperties As New System.Collections.ObjectModel.Collection(Of Integer)
    ''' <summary>
    ''' The hidden and most-used ids only filter Properties in GridProperties and
    ''' IsPropertyVisibleFor. An id listed here but not in Properties is never shown.
    ''' </summary>
    Private mHiddenProperties As New System.Collections.ObjectModel.Collection(Of Integer)
    Private mMostUsedProperties As New System.Collections.ObjectModel.Collection(Of Integer)
    ''' <summary>
    ''' Defaults are keyed by property id. Only non-empty expressions are stored, and a later one
    ''' for the same id replaces the earlier.
    ''' </summary>
    Private mDefaultValues As New Dictionary(Of Integer, String)
#End Region

    Public Sub New(ByVal name As String, ByVal value As String)
        mName = name
        mPluralName = value
    End Sub

#Region "Public Properties"
    Public ReadOnly Property Name() As String
        Get
            Return mName
        End Get
    End Property

    Public ReadOnly Property PluralName() As String
        Get
            Return mPluralName
        End Get
    End Property

    Public ReadOnly Property Properties() As System.Collections.ObjectModel.Collection(Of Integer)
        Get
            Return mProperties
        End Get
    End Property

    Public ReadOnly Property HiddenProperties() As System.Collections.ObjectModel.Collection(Of Integer)
        Get
            Return mHiddenProperties
        End Get
    End Property

    Public ReadOnly Property MostUsedProperties() As System.Collections.ObjectModel.Collection(Of Integer)
        Get
            Return mMostUsedProperties
        End Get
    End Property
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Adds a property id. The expression, when given, is the default value of the property.
    ''' </summary>
    Friend Sub AddProperty(ByVal propertyId As Integer, ByVal expression As String)
        ' A repeated id keeps its first position. A second call only adds or replaces its default.
        If Not mProperties.Contains(propertyId) Then
            mProperties.Add(propertyId)
        End If
        ' An empty or missing expression leaves any earlier default in place rather than clearing
        ' it.
        If Not String.IsNullOrEmpty(expression) Then
            mDefaultValues(propertyId) = expression
        End If
    End Sub

    ''' <summary>
    ''' The copy gets its own collections and dictionary. Adding ids or defaults to it leaves this
    ''' definition unchanged.
    ''' </summary>
    Friend Function DeepCopy() As PropertyContainerDefinition
        Dim copy As New PropertyContainerDefinition(mName, mPluralName)
        For Each propertyId As Integer In mProperties
            copy.mProperties.Add(propertyId)
        Next
        For Each propertyId As Integer In mHiddenProperties
            copy.mHiddenProperties.Add(propertyId)
        Next
        For Each propertyId As Integer In mMostUsedProperties
            copy.mMostUsedProperties.Add(propertyId)
        Next
        For Each pair As KeyValuePair(Of Integer, String) In mDefaultValues
            copy.mDefaultValues.Add(pair.Key, pair.Value)
        Next
        Return copy
    End Function

    ''' <summary>   The default value the specification gives for the property, or Nothing.   </summary>
    Public Shared Function ResolveDefaultValue(ByVal container As IPropertyContainer, ByVal propertyId As Integer) As Object
        ' The container hands over its definition through its indexed default member called with
        ' False. Without one, no default exists.
        Dim definition As PropertyContainerDefinition = container(False)
        If definition Is Nothing Then
            Return Nothing
        End If
        If definition.mDefaultValues.ContainsKey(propertyId) Then
            Return definition.mDefaultValues(propertyId)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' True when the container holds the property and its definition shows it (allowed and not
    ''' hidden).
    ''' </summary>
    Public Shared Function IsPropertyVisibleFor(ByVal container As IPropertyContainer, ByVal propertyId As Integer) As Boolean
        Dim definition As PropertyContainerDefinition = container(False)
        If definition Is Nothing Then
            Return False
        End If
        ' A property that is not allowed or is hidden is invisible, even when the container holds
        ' a value for it.
        If Not definition.Properties.Contains(propertyId) OrElse definition.HiddenProperties.Contains(propertyId) Then
            Return False
        End If
        ' Visibility also needs the container to return a property object. For a Procedure, ID,
        ' Name and Local are always created, so they pass whenever the definition allows them.
        Return container.GetPropertyByPropertyType(propertyId) IsNot Nothing
    End Function

    ''' <summary>   The properties for the grid: all shown ones, or only the most used.   </summary>
    Public Function GridProperties(ByVal mostUsed As Boolean) As IEnumerable(Of Integer)
        ' Example: Properties [1, 2, 7], hidden [7], most used [2]. mostUsed True gives [2] and
        ' False gives [1, 2], always in the order of Properties.
        Dim result As New List(Of Integer)
        For Each propertyId As Integer In mProperties
            If Not mHiddenProperties.Contains(propertyId) Then
                If Not mostUsed OrElse mMostUsedProperties.Contains(propertyId) Then
                    result.Add(propertyId)
                End If
            End If
        Next
        Return result
    End Function
#End Region

End Class
End Namespace
