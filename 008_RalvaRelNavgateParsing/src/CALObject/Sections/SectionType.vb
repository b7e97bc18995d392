' Keeps a two-way registry between integer section ids and string keys, shared across the program.
' The shared constructor fixes the predefined ids 1 to 15, but the two dictionaries stay empty
' until the first call to Add(key) loads the predefined entries through Initialize. Later keys
' passed to Add(key) get ids numbered on from the last predefined id. Reset empties both
' dictionaries so that the next Add(key) loads the predefined entries again.
Namespace CALObject.Sections
    Public NotInheritable Class SectionType
        Private Shared Property KeysById() As SortedDictionary(Of Integer, String)
        Private Shared Property IdsByKey() As SortedDictionary(Of String, Integer)

        Friend Shared Property FirstSectionId() As Integer
        Friend Shared Property SecondSectionId() As Integer
        Public Shared Property Fields() As Integer
        Friend Shared Property FifthSectionId() As Integer
        Public Shared Property Keys() As Integer
        Friend Shared Property SixthSectionId() As Integer
        Friend Shared Property Properties() As Integer
        Friend Shared Property EighthSectionId() As Integer
        Friend Shared Property NinthSectionId() As Integer
        Friend Shared Property EleventhSectionId() As Integer
        Friend Shared Property TwelfthSectionId() As Integer
        Friend Shared Property ThirteenthSectionId() As Integer
        Friend Shared Property ZeroSectionId() As Integer

        Friend Shared Property FourteenthSectionId() As Integer
        Private Shared Property LastPredefinedSectionId() As Integer

        Private Shared Property LastSectionId() As Integer

        ''' <summary>
        ''' Only assigns the id numbers; no dictionary entry exists until Initialize runs.
        ''' </summary>
        Shared Sub New()
            KeysById = New SortedDictionary(Of Integer, String)
            IdsByKey = New SortedDictionary(Of String, Integer)

            FirstSectionId = 1
            SecondSectionId = 2
            Fields = 3
            FifthSectionId = 4
            Keys = 5
            SixthSectionId = 6
            Properties = 7
            EighthSectionId = 8
            NinthSectionId = 9
            EleventhSectionId = 10
            TwelfthSectionId = 11
            ThirteenthSectionId = 12
            ZeroSectionId = 13
            FourteenthSectionId = 14
            LastPredefinedSectionId = 15
        End Sub

        ''' <summary>
        ''' The flag is set before loading, so this loads the predefined entries once per Reset.
        ''' </summary>
        Private Shared Sub Initialize()
            If IsInitialized = False Then
                IsInitialized = True
                AddPredefinedSections()
            End If
        End Sub

        ''' <summary>
        ''' Ids 4, 7, 13 and 15 share one key, so IdsByKey ends with that key mapped to 15. Setting
        ''' LastSectionId to 15 makes the next new key get 16.
        ''' </summary>
        Private Shared Sub AddPredefinedSections()
            Add(FirstSectionId, "{^K^OPMK{^K^vKZRL")
            Add(SecondSectionId, "{^K^lZK")
            Add(Fields, "yVZS[L")
            Add(FifthSectionId, "")
            Add(Keys, "tZFL")
            Add(SixthSectionId, "o^XZ|PQKMPSL")
            Add(Properties, "")
            Add(EighthSectionId, "mZOPMK{^K^vKZRL")
            Add(NinthSectionId, "mZNJZLKyPMR")
            Add(EleventhSectionId, "mZNJZLKyPMR|PQKMPSL")
            Add(TwelfthSectionId, "mZNJZLKo^XZ")
            Add(ZeroSectionId, "")
            Add(FourteenthSectionId, "~\KVPQL")
            Add(LastPredefinedSectionId, "")
            LastSectionId = LastPredefinedSectionId
        End Sub

        ''' <summary>
        ''' KeysById.Add throws on a repeated id, while the indexer on IdsByKey lets a repeated key
        ''' overwrite its earlier id.
        ''' </summary>
        Private Shared Sub Add(ByVal sectionId As Integer, ByVal key As String)
            KeysById.Add(sectionId, key)
            IdsByKey(key) = sectionId
        End Sub

        ''' <summary>
        ''' The id properties keep their values; only the registry and the counter restart.
        ''' </summary>
        Friend Shared Sub Reset()
            KeysById.Clear()
            IdsByKey.Clear()
            LastSectionId = 0
            IsInitialized = False
        End Sub

        ''' <summary>
        ''' Throws KeyNotFoundException for an unregistered id, and does not load the predefined
        ''' entries itself.
        ''' </summary>
        Public Shared ReadOnly Property GetById(ByVal sectionId As Integer) As String
            Get
                Return KeysById(sectionId)
            End Get
        End Property

        ''' <summary>
        ''' Returns 0 for an unknown key; no registered section has id 0.
        ''' </summary>
        Friend Shared ReadOnly Property GetByKey(ByVal key As String) As Integer
            Get
                If IdsByKey.ContainsKey(key) Then
                    Return IdsByKey(key)
                End If
                Return 0
            End Get
        End Property

        ''' <summary>
        ''' Example: after loading, a new key gets 16, a second new key gets 17, and passing the
        ''' first key again returns 16 without moving the counter.
        ''' </summary>
        Friend Shared Function Add(ByVal key As String) As Integer
            Call Initialize()
            If IdsByKey.ContainsKey(key) = False Then
                LastSectionId += 1
                KeysById.Add(LastSectionId, key)
                IdsByKey.Add(key, LastSectionId)
            End If
            Return IdsByKey(key)
        End Function

        Private Shared Property IsInitialized() As Boolean
    End Class
End Namespace
