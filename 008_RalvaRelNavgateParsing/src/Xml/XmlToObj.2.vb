Namespace Xml
Partial Public NotInheritable Class XmlToObj

    ''' <summary>
    ''' Reads one variable element of the given type and moves the reader past it.
    ''' </summary>
    Private Function ReadVariable(ByVal variableType As CALObject.Variables.VariableType, ByVal depth As Integer) As CALObject.Variables.Variable
        Throw New NotImplementedException("[P5]")
    End Function

End Class
End Namespace
