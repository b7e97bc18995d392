Namespace CALObject.Properties
    Partial Public NotInheritable Class PropertyProcedure

        ''' <summary>   Reads one variable declaration line into the container.   </summary>
        Friend Shared Sub AddVariable(ByVal reader As Conversion.ObjReader, ByVal variableContainer As Variables.IVariableContainer, ByVal [type] As Variables.VariableType)
            ' The type is set before Parse reads the declaration from the reader. The variable
            ' joins the container only after Parse returns, so a Parse that throws adds nothing.
            Dim newVariable As New Variables.Variable
            newVariable.VariableType = [type]
            newVariable.Parse(variableContainer, reader)
            variableContainer.Variables.Add(newVariable)
        End Sub

    End Class
End Namespace
