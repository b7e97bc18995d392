' Shared entry points over ReferenceBox's caches, which keep ObjectEntry records under a Double
' key, plus per-type maps from name to number and from number to name. UpdateWithObj resolves each
' reference of a parsed object to a number, registers it, and then stores the object and its name.
' The lookup functions read those caches, matching names in upper case. When the host answers a
' request late, the shared WaitForAnswer flag is raised. RemoveObject deletes an object from the
' entry map and both name maps.
Imports RalvaRel.Navgate.Parsing.References
Imports RalvaRel.Navgate.Parsing.Events
Imports System.Collections.Concurrent

Namespace References

    Public NotInheritable Class ReferenceManager

        ''' <summary>
        ''' Set to True whenever a host request reports DelayedAnswer. No method here resets it, so
        ''' it stays True once raised.
        ''' </summary>
        Public Shared Property WaitForAnswer As Boolean

        Public Shared Sub UpdateWithObj(obj As RalvaRel.Navgate.Parsing.CALObject.Obj)

            Dim ref As New Initialize.GetReferences
            For Each refItem In ref.CollectReferences(obj)

                Dim objno As Integer = 0
                ' An ObjectNo of 0 means the reference gave only a name. If the name is also
                ' empty, objno stays 0, and that 0 is still passed to UpdateReferenceObject.
                If refItem.ObjectNo = 0 Then

                    If refItem.ObjectName <> "" Then

                        objno = ReferenceBox.GetObjectNo(refItem.ObjectType, refItem.ObjectName)
                        ' NodeCache is asked by name whatever the reference's object type.
                        If objno = 0 Then objno = NodeCache.TableNoOfName(refItem.ObjectName)

                        If objno = 0 Then

                            ' The host is asked only after both caches returned 0. Its answer may
                            ' itself be 0.
                            Dim eargs As InfoRequestEventArgs = New InfoRequestEventArgs(InfoRequestType.ObjectNo, refItem.ObjectType, refItem.ObjectName)
                            objno = ParseEvents.ObjectNo(eargs)
                            If eargs.DelayedAnswer Then

                                WaitForAnswer = True

                            End If

                        End If

                    End If

                Else

                    objno = refItem.ObjectNo

                End If

                ' The reference is registered even when no number was found.
                ReferenceBox.UpdateReferenceObject(refItem.ObjectType, objno)

                ' External references also register the table behind the object, as given by
                ' ResolveTableNo. A 0 result skips that step.
                If refItem.IsExternal Then

                    Dim tableNo As Integer = ResolveTableNo(refItem.ObjectType, objno)
                    If tableNo <> 0 Then ReferenceBox.UpdateReferenceObject(RalvaRel.Navgate.Parsing.CALObject.ObjectType.Table, tableNo)

                End If

            Next

            ' The object's own entry is stored only after all of its references are registered.
            ' Its name is recorded last, so later name lookups can find it.
            Dim rb As ObjectEntry = ReferenceBox.GetEntry(obj.ObjectType, obj.ObjectNo)
            rb.Store(obj)
            ReferenceBox.StoreObjectName(obj.ObjectType, obj.ObjectNo, obj.Name)

        End Sub

        Public Shared Function GetPublicMembers(objectType As Integer, objectNo As Integer) As Members

            Return ReferenceBox.GetEntry(objectType, objectNo).GetPublicMembers

        End Function

        Public Shared Function GetKeys(objectNo As Integer) As KeyCollection

            Return ReferenceBox.GetEntry(CALObject.ObjectType.Table, objectNo).GetKeys

        End Function


        Friend Shared Function GetObjectSnapshot(objectType As Integer, objectNo As Integer) As ObjectEntity

            Return ReferenceBox.GetEntry(objectType, objectNo).Snapshot

        End Function

        ''' <summary>
        ''' objno starts at 0. Nothing is returned when the type or name is not cached, or when the
        ''' cached number is 0. The name is looked up in upper case, the same form RemoveObject
        ''' removes.
        ''' </summary>
        Friend Shared Function FindObjectByName(objectType As Integer, objectName As String) As ObjectEntity

            Dim objno As Integer
            If ReferenceBox.NumbersByType.ContainsKey(objectType) Then

                Dim nameToNo As ConcurrentDictionary(Of String, Integer) = ReferenceBox.NumbersByType.Item(objectType)
                If nameToNo.ContainsKey(objectName.ToUpper) Then

                    objno = ReferenceBox.NumbersByType.Item(objectType).Item(objectName.ToUpper)

                End If

            End If

            If objno <> 0 Then Return ReferenceBox.GetEntry(objectType, objno).Snapshot

            Return Nothing

        End Function

        ''' <summary>
        ''' Lookup order: a stored name wins, then a numeric input is taken as the number itself (0
        ''' when it is no whole number of Integer's range), and only then is the host asked. A name
        ''' stored as "18" therefore beats the literal 18.
        ''' </summary>
        Public Shared Function ObjectNoOfInputName(objectType As Integer, objectName As String) As Integer

            ' An empty or null name gives 0 without touching the caches or the host.
            If String.IsNullOrEmpty(objectName) Then Return 0

            If ReferenceBox.NumbersByType.ContainsKey(objectType) Then

                Dim nametoNo As ConcurrentDictionary(Of String, Integer) = ReferenceBox.NumbersByType.Item(objectType)
                If nametoNo.ContainsKey(objectName.ToUpper) Then Return ReferenceBox.NumbersByType.Item(objectType).Item(objectName.ToUpper)

            End If

            Dim number As Integer
            ' For example "1.5" passes IsNumeric but fails Integer.TryParse, so 0 is returned and
            ' the host is never asked.
            If IsNumeric(objectName) Then Return If(Integer.TryParse(objectName, number), number, 0)

            Dim answer As InfoRequestEventArgs
            Dim objectNo As Integer

            answer = New InfoRequestEventArgs(InfoRequestType.ObjectNoOfInputName, objectType, objectName)
            objectNo = ParseEvents.ObjectNoOfInputName(answer)
            If answer.DelayedAnswer Then WaitForAnswer = True
            ' The quoted-number fallback is tried only when the host gave 0.
            If objectNo = 0 Then SetObjectNoFromQuotedNumber(objectName, objectNo)
            Return objectNo

        End Function

        ''' <summary>
        ''' Makes two passes over the table's fields. The first finds a case-insensitive exact name
        ''' or a numeric Id. The second finds a name prefix. The field's stored spelling is
        ''' returned, or Nothing if neither pass matches.
        ''' </summary>
        Public Shared Function FieldNameOfInputName(tableNo As Integer, fieldname As String) As String

            If String.IsNullOrEmpty(fieldname) Then Return Nothing

            ' For an Integer, comparing with Nothing means comparing with 0.
            If tableNo = Nothing Then Return Nothing

            Dim table As ObjectEntity = GetObjectSnapshot(RalvaRel.Navgate.Parsing.CALObject.ObjectType.Table, tableNo)

            If table.Members Is Nothing Then Return Nothing

            For Each en In table.Members.Items.Values

                If en.EntityType = Entities.EntityType.Field Then

                    If en.Name.ToUpper = fieldname.ToUpper Then

                        Return en.Name

                    End If

                    ' Name and Id matches are tested in the same pass. For example, with input "3"
                    ' the first field in Items order whose name is "3" or whose Id is 3 wins.
                    If IsNumeric(fieldname) Then

                        Dim f As FieldEntity = DirectCast(en, FieldEntity)
                        If f.Field.Id = CInt(fieldname) Then Return f.Name

                    End If

                End If

            Next

            ' This pass is reached only without an exact match. The first field whose name starts
            ' with the input wins, so "CUST" returns "Customer No." if that field comes first.
            Dim length As Integer = Len(fieldname)

            For Each en In table.Members.Items.Values

                If en.EntityType = Entities.EntityType.Field AndAlso Left(en.Name, length).ToUpper = fieldname.ToUpper Then

                    Return en.Name

                End If

            Next

            Return Nothing

        End Function


        ''' <summary>
        ''' Packs type and number into one Double. Type 1, number 18 gives 18.01, and type 5 gives
        ''' 18.05. Keys stay distinct only while objectType is 0 to 99; type 100, number 18 gives
        ''' 19.0, the same key as type 0, number 19.
        ''' </summary>
        Private Shared Function Key(objectType As Integer, objectNo As Integer) As Double

            Return objectNo + objectType / 100

        End Function

        Public Shared Function GetObjectName(objectType As Integer, objectNo As Integer) As String

            Return ReferenceBox.GetEntry(objectType, objectNo).GetName()

        End Function

        Friend Shared Function HasCachedObject(objectType As Integer, objectNo As Integer) As Boolean

            Dim entryKey As Double = Key(objectType, objectNo)
            ' The entry is created and loaded first, so that its flag below answers.
            If Not ReferenceBox.EntriesByKey.ContainsKey(entryKey) Then ReferenceBox.UpdateReferenceObject(objectType, objectNo)

            ' A table counts as cached when NodeCache holds it, even if its entry is not loaded.
            If objectType = RalvaRel.Navgate.Parsing.CALObject.ObjectType.Table Then

                If NodeCache.Contains(objectNo) Then Return True

            End If

            Return ReferenceBox.GetEntry(objectType, objectNo).IsLoaded

        End Function

        ''' <summary>
        ''' Only checks whether the upper-cased name is present in the type's name map. The entry
        ''' itself is not consulted.
        ''' </summary>
        Friend Shared Function HasCachedObject(objectType As Integer, objectName As String) As Boolean

            Return If(ReferenceBox.NumbersByType.ContainsKey(objectType),
                        ReferenceBox.NumbersByType(objectType).ContainsKey(objectName.ToUpper), False)

        End Function

        ''' <summary>
        ''' A table resolves to its own number. Other types use the entry's TableNo, and the final
        ''' Nothing becomes 0 for an Integer result.
        ''' </summary>
        Friend Shared Function ResolveTableNo(objectType As Integer, objectNo As Integer) As Integer

            If objectType = RalvaRel.Navgate.Parsing.CALObject.ObjectType.Table Then Return objectNo

            Dim entry As ObjectEntry = ReferenceBox.GetEntry(objectType, objectNo)
            If Not IsNothing(entry) Then
                Return entry.TableNo
            End If

            Return Nothing

        End Function

        ''' <summary>
        ''' Removes the entry under the key that Key builds, then the number-to-name item, then the
        ''' upper-cased name-to-number item. Each removal is skipped when its map lacks the key.
        ''' </summary>
        Public Shared Sub RemoveObject(obj As RalvaRel.Navgate.Parsing.CALObject.Obj)

            Dim entryKey As Double = Key(obj.ObjectType, obj.ObjectNo)
            If ReferenceBox.EntriesByKey.ContainsKey(entryKey) Then

                Dim r As ObjectEntry = Nothing
                ReferenceBox.EntriesByKey.TryRemove(entryKey, r)

            End If

            If ReferenceBox.NamesByType.ContainsKey(obj.ObjectType) Then

                If ReferenceBox.NamesByType.Item(obj.ObjectType).ContainsKey(obj.ObjectNo) Then

                    Dim n As String = Nothing
                    ReferenceBox.NamesByType.Item(obj.ObjectType).TryRemove(obj.ObjectNo, n)

                End If

            End If

            If ReferenceBox.NumbersByType.ContainsKey(obj.ObjectType) Then

                If ReferenceBox.NumbersByType.Item(obj.ObjectType).ContainsKey(obj.Name.ToUpper) Then

                    Dim o As Integer = Nothing
                    ReferenceBox.NumbersByType.Item(obj.ObjectType).TryRemove(obj.Name.ToUpper, o)

                End If

            End If

        End Sub
    End Class
End Namespace
