''' <summary>   Shared readers of property values.   </summary>
Friend NotInheritable Class StaticHolder

    ''' <summary>
    ''' Reads a bracketed filter list (each entry read by Filter.ReadProperties) into filters,
    ''' creating the collection when it is Nothing.
    ''' </summary>
    Friend Shared Sub GetCALFilter(ByVal reader As CALObject.Properties.PropReader, ByRef filters As System.Collections.ObjectModel.Collection(Of CALObject.Filter))
        Throw New NotImplementedException("[P2]")
    End Sub

End Class
