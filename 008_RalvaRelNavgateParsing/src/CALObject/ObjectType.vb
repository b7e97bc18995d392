Namespace CALObject
''' <summary>
''' Registry of the object types. The ids the code uses are fixed here (they equal the object
''' members of ValueType); the specification adds each type under its id with its name.
''' </summary>
Public NotInheritable Class ObjectType

#Region "Declarations"
    Private Shared Property DefinitionsById As SortedDictionary(Of Integer, ObjectDefinition) = New SortedDictionary(Of Integer, ObjectDefinition)

    Private Shared Property DefinitionsByKey As Dictionary(Of String, ObjectDefinition) = New Dictionary(Of String, ObjectDefinition)(StringComparer.OrdinalIgnoreCase)
#End Region

#Region "Object type ids"
    Public Shared Property Table As Integer = 1
    Public Shared Property Form As Integer = 2
    Public Shared Property Report As Integer = 3
    Public Shared Property XMLport As Integer = 6
    Public Shared Property Page As Integer = 8
#End Region

#Region "Methods"
    ''' <summary>   The definition of the id, or Nothing.   </summary>
    Public Shared ReadOnly Property GetById(ByVal objectTypeId As Integer) As ObjectDefinition
        Get
            If DefinitionsById.ContainsKey(objectTypeId) Then
                Return DefinitionsById(objectTypeId)
            End If
            Return Nothing
        End Get
    End Property

    ''' <summary>   The definition of the name, or Nothing.   </summary>
    Public Shared ReadOnly Property GetByKey(ByVal key As String) As ObjectDefinition
        Get
            If key IsNot Nothing AndAlso DefinitionsByKey.ContainsKey(key) Then
                Return DefinitionsByKey(key)
            End If
            Return Nothing
        End Get
    End Property

    ''' <summary>   Adds the object type, or returns the one already under the id.   </summary>
    Friend Shared Function Add(ByVal objectTypeId As Integer, ByVal name As String) As ObjectDefinition
        If DefinitionsById.ContainsKey(objectTypeId) Then
            Return DefinitionsById(objectTypeId)
        End If
        Dim definition As New ObjectDefinition(objectTypeId, name)
        DefinitionsById.Add(objectTypeId, definition)
        DefinitionsByKey.Add(name, definition)
        Return definition
    End Function
#End Region

End Class
End Namespace
