''' <summary>   Message formats of the parser.   </summary>
Friend NotInheritable Class AlxPrs

    ''' <summary>   {0} is the name of the property.   </summary>
    Friend Const pUnknownPropertyNotYetImplemented_y15Ph As String = "{0}"

End Class
