' Keeps a shared registry of element definitions, indexed both by integer id and by name, and
' fills it lazily. Every lookup, and every name-based Add, first calls Initialize, which runs
' ValuesInit once to register the fixed ids 0 to 16. Names added later through Add(name) get fresh
' ids numbered after the highest fixed id. Reset empties both maps and clears the flag, so the
' next call fills them again.
Namespace CALObject.Elements
' Summary:
'     An enumeration of layout elements types.
Public NotInheritable Class ElementType

#Region "Declarations                                                          "
    ' Create new dictionary.
    Private Shared Property ElementLookupById As SortedDictionary(Of Integer, ElementDefinition) = New SortedDictionary(Of Integer, ElementDefinition)

    ''' <summary>
    ''' Sorted by name. When several ids share one name, this map keeps only the definition
    ''' registered last under that name.
    ''' </summary>
    Private Shared Property ElementLookupByName As SortedDictionary(Of String, ElementDefinition) = New SortedDictionary(Of String, ElementDefinition)

#End Region ' Declarations

#Region "Generated tag id enum values                                          "
    ''' <summary>
    ''' These values become ids when ValuesInit runs, so changing one before the first lookup
    ''' changes the id its entry is registered under.
    ''' </summary>
    Friend Shared Property None As Integer = 0
    Friend Shared Property Action As Integer = 1
    Friend Shared Property Trigger As Integer = 2
    Public Shared Property Field As Integer = 3
    Friend Shared Property Group As Integer = 4
    Public Shared Property Key As Integer = 5
    Friend Shared Property Detail As Integer = 6
    Friend Shared Property [Option] As Integer = 7
    Friend Shared Property [Event] As Integer = 8
    Friend Shared Property Summary As Integer = 9
    Public Shared Property QueryElement As Integer = 10
    Friend Shared Property Report As Integer = 11
    Friend Shared Property Section As Integer = 12
    Friend Shared Property Hint As Integer = 13
    Friend Shared Property Line As Integer = 14
    Friend Shared Property Row As Integer = 15
    Friend Shared Property Column As Integer = 16

#End Region ' Generated tag id enum values

#Region "Methods                                                               "

    ''' <summary>
    ''' Initualize on first use
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared Sub Initialize()
        ' The flag stops the fixed entries from being registered twice, which would make the id
        ' map's Add throw on a duplicate key.
        If Not Intialized Then
            Intialized = True
            ValuesInit()
        End If
    End Sub

    ''' <summary>
    '''     Initialize static class members properties and fields.
    ''' </summary>
    Private Shared Sub ValuesInit()
        Add(None, "None")
        Add(Action, "Action")
        Add(Trigger, "mZOPMK{^K^vKZR")
        Add(Field, "Field")
        Add(Group, "")
        Add(Key, "Key")
        Add(Detail, "rZQJvKZR")
        Add([Option], "Option")
        Add([Event], "Event")
        Add(Summary, "")
        Add(QueryElement, "QueryElement")
        Add(Report, "mZNJZLKyPMR")
        Add(Section, "Section")
        Add(Hint, "gRSoPMKzSZRZQK")
        Add(Line, "{^K^OPMK{^K^vKZR")
        Add(Row, "")
        Add(Column, "")
        ' Column (16) is the highest fixed id, so the first name-based Add after initialization
        ' hands out id 17.
        ElementLookupByIdAndNameCount = Column
    End Sub


    ''' <summary>
    ''' Add Element definition to the static collection
    ''' </summary>
    ''' <param name="elementId">The elements id text</param>
    ''' <param name="elementName">the elements name</param>
    Private Shared Sub Add(ByVal elementId As Integer, ByVal elementName As String)
        Dim definition As New ElementDefinition(elementId, elementName)
        ElementLookupById.Add(elementId, definition)
        ' Uses indexer assignment rather than Add, so a repeated name overwrites the earlier
        ' definition instead of throwing; the id map still holds both.
        ElementLookupByName(elementName) = definition
    End Sub

    ''' <summary>
    ''' Clear all element definitions
    ''' </summary>
    Friend Shared Sub Reset()
        ElementLookupById.Clear()
        ElementLookupByName.Clear()
        Intialized = False
        ' The counter goes back to Column on the next Initialize, because ValuesInit sets it
        ' again.
        ElementLookupByIdAndNameCount = 0
    End Sub

    ''' <summary>
    ''' </summary>
    ''' <param name="elementId">element id</param>
    ''' <returns>element defination object</returns>
    Public Shared ReadOnly Property GetById(ByVal elementId As Integer) As ElementDefinition
        Get
            Initialize()
            ' An unknown id throws a KeyNotFoundException here, whereas GetByName returns Nothing
            ' for an unknown name.
            Return ElementLookupById(elementId)
        End Get
    End Property

    ''' <summary>
    ''' </summary>
    ''' <param name="name">element name symbol</param>
    ''' <returns>property defination object</returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property GetByName(ByVal name As String) As ElementDefinition
        Get
            Initialize()
            If ElementLookupByName.ContainsKey(name) Then
                Return ElementLookupByName(name)
            End If

            Return Nothing
        End Get
    End Property


    Private Shared Property ElementLookupByIdAndNameCount As Integer
    Private Shared Property Intialized As Boolean

    ''' <summary>
    ''' Returns the existing definition when the name is already known, so calling it twice with one
    ''' name yields the same object and uses up only one id.
    ''' </summary>
    Friend Shared Function Add(ByVal name As String) As ElementDefinition
        Initialize()
        If ElementLookupByName.ContainsKey(name) Then
            Return ElementLookupByName(name)
        End If

        ' New ids come from incrementing the counter: after initialization the first new name gets
        ' 17 and the next gets 18.
        ElementLookupByIdAndNameCount = ElementLookupByIdAndNameCount + 1
        Dim rval As New ElementDefinition(ElementLookupByIdAndNameCount, name)
        ElementLookupById.Add(ElementLookupByIdAndNameCount, rval)
        ElementLookupByName.Add(name, rval)
        Return ElementLookupByName(name)
    End Function

#End Region ' Methods

End Class

End Namespace
