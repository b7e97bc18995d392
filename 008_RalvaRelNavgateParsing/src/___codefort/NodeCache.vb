Imports RalvaRel.Navgate.Parsing
Namespace Global.___codefort
Partial Friend NotInheritable Class NodeCache

    ''' <summary>
    ''' The object no. stored under the name, 0 when the name is not cached.
    ''' </summary>
    Friend Shared Function aqt(name As String) As Int32
        Dim objectNo As Int32
        If name IsNot Nothing Then Indexes.TryGetValue(name, objectNo)
        Return objectNo
    End Function

    ''' <summary>
    ''' True when the table is cached.
    ''' </summary>
    Friend Shared Function aqq(tableNo As Int32) As Boolean
        Return Nodes.ContainsKey(tableNo)
    End Function

End Class
End Namespace
