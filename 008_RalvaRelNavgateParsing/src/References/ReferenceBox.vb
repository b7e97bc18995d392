Imports RalvaRel.Navgate.Parsing.CALObject.Properties

Namespace References
Public NotInheritable Class ReferenceBox

    ''' <summary>
    ''' This ConcurrentDictionary collection to store the temporary object's fields data.
    ''' The double work as the key for Concurrent dictionary collection.
    ''' Double value contain the information of Object Type and Object no.
    ''' </summary>
    Friend Shared ReadOnly EntriesByKey As New System.Collections.Concurrent.ConcurrentDictionary(Of Double, ObjectEntry)

    ''' <summary>
    ''' This ConcurrentDictionary collection to store the temporary object's name.
    ''' The key value is object type .
    ''' For each key it is contain the concurrent dictionary collection of object no and object name.
    ''' </summary>
    Friend Shared ReadOnly NamesByType As New System.Collections.Concurrent.ConcurrentDictionary(Of Integer, System.Collections.Concurrent.ConcurrentDictionary(Of Integer, String))

    ''' <summary>
    ''' This ConcurrentDictionary collection to store the temporary object's no.
    ''' The key value is object type .
    ''' For each key it is contain the concurrent dictionary collection of object name and object no.
    ''' </summary>
    Friend Shared ReadOnly NumbersByType As New System.Collections.Concurrent.ConcurrentDictionary(Of Integer, System.Collections.Concurrent.ConcurrentDictionary(Of String, Integer))

    Public Shared Sub UpdateReferenceObject(objectType As Integer, objectNo As Integer)
        Dim objectMetadata As ObjectEntry = GetEntry(objectType, objectNo)

        objectMetadata.Load()

        ' There is no object. Good do not need to do anything
        If objectMetadata.IsEmpty Then Return

        StoreObjectName(objectType, objectNo, objectMetadata.GetName())
    End Sub

    Friend Shared Sub StoreObjectName(objectType As Integer, objectNo As Integer, objectName As String)

        Try
            If objectNo <> 0 Then

                ' The purpose is to cache the object name based on object no and object type.
                Dim namesByNo As System.Collections.Concurrent.ConcurrentDictionary(Of Integer, String)

                If NamesByType.ContainsKey(objectType) Then
                    namesByNo = NamesByType(objectType)
                Else
                    namesByNo = New System.Collections.Concurrent.ConcurrentDictionary(Of Integer, String)
                    namesByNo = NamesByType.GetOrAdd(objectType, namesByNo)
                End If

                If namesByNo.ContainsKey(objectNo) Then
                    namesByNo(objectNo) = objectName
                Else
                    namesByNo.TryAdd(objectNo, objectName)
                End If
            End If

            If Not String.IsNullOrEmpty(objectName) Then

                ' The purpose is to cache the object no based on object type and object name.
                Dim nameKey As String = objectName.ToUpper
                Dim numbersByName As System.Collections.Concurrent.ConcurrentDictionary(Of String, Integer)

                If NumbersByType.ContainsKey(objectType) Then
                    numbersByName = NumbersByType(objectType)
                Else
                    numbersByName = New System.Collections.Concurrent.ConcurrentDictionary(Of String, Integer)
                    numbersByName = NumbersByType.GetOrAdd(objectType, numbersByName)
                End If

                If numbersByName.ContainsKey(nameKey) Then
                    numbersByName(nameKey) = objectNo
                Else
                    numbersByName.TryAdd(nameKey, objectNo)
                End If
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Get reference object from the metadata objects
    ''' </summary>
    ''' <param name="objectType"></param>
    ''' <param name="objectNo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function GetEntry(objectType As Integer, objectNo As Integer) As ObjectEntry
        Dim entryKey As Double = Key(objectType, objectNo)

        ' Insert the metadata reference object when it is not there yet
        If Not EntriesByKey.ContainsKey(entryKey) Then
            InsertEntry(objectType, objectNo)
            Return EntriesByKey.GetOrAdd(entryKey, Function(k) New ObjectEntry(objectType, objectNo))
        End If

        Return EntriesByKey.GetOrAdd(entryKey, Function(k) New ObjectEntry(objectType, objectNo))
    End Function

    Friend Shared Function GetPropertyCaption(objectType As Integer, objectNo As Integer) As PropertyCaption
        Dim objectMetadata As ObjectEntry
        objectMetadata = GetEntry(objectType, objectNo)

        If objectMetadata Is Nothing Then
            Return Nothing
        End If

        Return objectMetadata.Caption
    End Function

    ''' <summary>
    ''' Get reference object from the metadata objects. 
    ''' This is public method.
    ''' </summary>
    ''' <param name="objectType">As Integer</param>
    ''' <param name="objectNo">As Integer</param>
    ''' <returns>As KeyCollection</returns>
    ''' <remarks></remarks>
    Public Shared Function GetKeyCollection(objectType As Integer, objectNo As Integer) As KeyCollection
        Dim objectMetadata As ObjectEntry
        objectMetadata = GetEntry(objectType, objectNo)

        If objectMetadata Is Nothing Then
            Return Nothing
        End If

        Return objectMetadata.GetKeys()
    End Function

    ''' <summary>
    ''' When get reference object with the key value, and there is nothing, 
    ''' this function will insert the needed entry.
    ''' </summary>
    ''' <param name="objectType"></param>
    ''' <param name="objectNo"></param>
    Private Shared Sub InsertEntry(objectType As Integer, objectNo As Integer)
        Try
            Dim entry As New ObjectEntry(objectType, objectNo)
            EntriesByKey.TryAdd(Key(objectType, objectNo), entry)
        Catch ex As Exception
        End Try
    End Sub

    Public Shared Function GetObjectNo(objectType As Integer, objectName As String) As Integer
        If NumbersByType.ContainsKey(objectType) Then
            If Not String.IsNullOrWhiteSpace(objectName) Then
                If NumbersByType(objectType).ContainsKey(objectName.ToUpper) Then
                    Return NumbersByType(objectType)(objectName.ToUpper)
                End If
            End If
        End If

        Return 0
    End Function

    Private Shared Function Key(objectType As Integer, objectNo As Integer) As Double
        Dim objectTypeDbl, objectNoDbl As Double

        objectNoDbl = objectNo
        objectTypeDbl = objectType

        Key = objectNoDbl + objectTypeDbl / 100
    End Function

    Public Shared Sub ClearCache()
        EntriesByKey.Clear()
        NamesByType.Clear()
        NumbersByType.Clear()

        GC.Collect()
    End Sub

    Public Shared Sub PreventMemoryOverflow()
        If Settings.ObjectCache <> -1 Then

            Dim used As Long = GC.GetTotalMemory(False)
            Dim limit As Long = CLng(Settings.ObjectCache) * 1024 * 1024

            If used > limit Then
                ClearCache()
                GC.Collect()
            End If
        End If
    End Sub
End Class
End Namespace
