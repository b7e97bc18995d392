Namespace Identification
Partial Public NotInheritable Class Instances

    ''' <summary>
    ''' The instance stored under the upper-cased name, or Nothing when there is none.
    ''' </summary>
    Friend ReadOnly Property Instances(key As String) As Instance
        Get
            Dim found As Instance = Nothing
            KeyedInstances.TryGetValue(UCase(key), found)
            Return found
        End Get
    End Property

End Class
End Namespace
