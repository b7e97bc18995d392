''' <summary>
''' The tables read so far (name, fields and keys), kept when ReferenceBox clears its cache: Nodes by
''' table no., Indexes the table no. by name.
''' </summary>
Partial Friend NotInheritable Class NodeCache

    ''' <summary>
    ''' The object no. stored under the name, 0 when the name is not cached.
    ''' </summary>
    Friend Shared Function TableNoOfName(name As String) As Int32
        Dim objectNo As Int32
        SyncLock Nodes
            If name IsNot Nothing Then Indexes.TryGetValue(name, objectNo)
        End SyncLock
        Return objectNo
    End Function

    ''' <summary>
    ''' True when the table is cached.
    ''' </summary>
    Friend Shared Function Contains(tableNo As Int32) As Boolean
        SyncLock Nodes
            Return Nodes.ContainsKey(tableNo)
        End SyncLock
    End Function

    ''' <summary>
    ''' The cached table, which must be there.
    ''' </summary>
    Friend Shared Function Node(tableNo As Int32) As TableNode
        SyncLock Nodes
            Return Nodes(tableNo)
        End SyncLock
    End Function

    ''' <summary>
    ''' Caches the table, replacing what was cached under its TableNo and its name.
    ''' </summary>
    Friend Shared Sub Add(table As TableNode)
        SyncLock Nodes
            Nodes(table.TableNo) = table
            If table.Name IsNot Nothing Then Indexes(table.Name) = table.TableNo
        End SyncLock
    End Sub

End Class
