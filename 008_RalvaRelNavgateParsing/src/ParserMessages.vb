''' <summary>   Message formats of the parser.   </summary>
Friend NotInheritable Class ParserMessages

    ''' <summary>   {0} is the name of the property.   </summary>
    Friend Const UnknownPropertyNotYetImplemented As String = "{0}"

End Class
