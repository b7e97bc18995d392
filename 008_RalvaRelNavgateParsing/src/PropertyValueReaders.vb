''' <summary>   Shared readers of property values.   </summary>
Friend NotInheritable Class PropertyValueReaders

    ''' <summary>
    ''' Reads a bracketed filter list (each entry read by Filter.ReadProperties) into filters,
    ''' creating the collection when it is Nothing.
    ''' </summary>
    Friend Shared Sub GetCALFilter(ByVal reader As CALObject.Properties.PropReader, ByRef filters As System.Collections.ObjectModel.Collection(Of CALObject.Filter))
        If filters Is Nothing Then filters = New System.Collections.ObjectModel.Collection(Of CALObject.Filter)
        ' Past the keyword to the opening parenthesis; the entries are separated by ','.
        reader.ReadTill(40)
        reader.OffSet += 1
        Do Until reader.Eos OrElse reader.ActiveCharacter() = ")"
            Dim filter As New CALObject.Filter
            filter.ReadProperties(reader)
            filters.Add(filter)
            If reader.ActiveCharacter() = "," Then
                reader.OffSet += 1
                reader.GotoFirstCharacter()
            End If
        Loop
        reader.OffSet += 1
    End Sub

End Class
