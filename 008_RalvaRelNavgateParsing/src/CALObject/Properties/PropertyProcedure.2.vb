Namespace CALObject.Properties
    Partial Public NotInheritable Class PropertyProcedure

        ''' <summary>   Reads one variable declaration line into the container.   </summary>
        Friend Shared Sub AddVariable(ByVal reader As Conversion.ObjReader, ByVal variableContainer As Variables.IVariableContainer, ByVal [type] As Variables.VariableType)
            Throw New NotImplementedException("[P2]")
        End Sub

    End Class
End Namespace
