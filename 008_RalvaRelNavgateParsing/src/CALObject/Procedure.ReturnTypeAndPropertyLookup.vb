Imports System.Text
Imports RalvaRel.Navgate.Parsing.CALObject.Properties
Imports RalvaRel.Navgate.Parsing.Conversion
Imports RalvaRel.Navgate.Parsing.CALObject.Variables

Namespace CALObject

    Partial Public NotInheritable Class Procedure

        ''' <summary>   Writes the return value of the header, after its closing parenthesis.   </summary>
        Private Sub WriteReturnTypeCode(code As StringBuilder)
            Dim returnValue As CALObject.Variables.Variable = Me.ExitValue
            ' A return value added from the menu stands among the variables.
            If returnValue Is Nothing Then
                returnValue = Me.Variables.FirstOrDefault(Function(v) v.VariableType = CALObject.Variables.VariableType.ExitValue)
            End If
            If returnValue Is Nothing OrElse returnValue.Value Is Nothing Then
                Return
            End If
            code.Append(" ")
            returnValue.AppendDefinition(code, 0)
        End Sub

        ''' <summary>
        ''' Reads the return value of the header into ExitValue: " : Type" or " Name@Id : Type",
        ''' from the space after the closing parenthesis; the reader stops on the ';'.
        ''' </summary>
        Private Sub ParseReturnType(reader As ObjReader)
            Dim exitVariable As New Variable
            exitVariable.VariableType = VariableType.ExitValue
            reader.OffSet += 1
            exitVariable.Parse(Me, reader)
            Me.ExitValue = exitVariable
        End Sub

        Friend Function GetPropertyByPropertyType(propertyId As Integer) As IProperty Implements IPropertyContainer.GetPropertyByPropertyType
            Select Case propertyId
                Case PropertyType.ID
                    Return PropertyType.CreateNew(Me, propertyId, CStr(Me.Id))
                Case PropertyType.Name
                    Return PropertyType.CreateNew(Me, propertyId, Me.Name)
                Case PropertyType.Local
                    Return PropertyType.CreateNew(Me, propertyId, Me.Local.ToString())
            End Select
            If Me.Properties IsNot Nothing Then
                For Each p As IProperty In Me.Properties
                    If p.PropertyId = propertyId Then
                        Return p
                    End If
                Next
            End If
            Return Nothing
        End Function

    End Class

End Namespace
