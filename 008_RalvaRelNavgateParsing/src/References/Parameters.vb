' Describes a routine's parameter list, where a final OptionalList parameter may stand for any
' number of trailing arguments; indexing and the maximum count both follow that rule.
Imports System.Collections.ObjectModel

Namespace References
Public NotInheritable Class Parameters
    Public Property ParameterList As New Collection(Of Parameter)
    Property RecordIdPossible As Boolean
    Friend Function Description() As String
        Dim sb As New Text.StringBuilder
        ' Only the first parameter is described with firstParameter True; every later one gets False.
        Dim firstParameter As Boolean = True
        ' An empty list gives an empty string; otherwise the joined descriptions are wrapped in a
        ' tab on each side.
        If ParameterList.Count > 0 Then
            sb.Append(vbTab)
            For Each par In ParameterList
                sb.Append(par.ParameterDescription(firstParameter))

                firstParameter = False
            Next
            sb.Append(vbTab)
        End If
        Return sb.ToString
    End Function
    Default Public ReadOnly Property GetParameter(parameterIndex As Int32) As Parameter
        Get
            If parameterIndex >= ParameterList.Count Then
                ' An index past the end maps to the last parameter when it repeats. For example,
                ' with two parameters ending in an OptionalList, index 5 returns the second;
                ' otherwise the result is Nothing.
                If ParameterList.Count > 0 AndAlso ParameterList(ParameterList.Count - 1).Repeat = RepeatableType.OptionalList Then Return ParameterList(ParameterList.Count - 1)
                Return Nothing
            End If
            Return ParameterList(parameterIndex)
        End Get
    End Property
    Friend Function CountSingle() As Int32
        Dim ret As Int32 = 0
        For Each par In ParameterList
            ' Counts only parameters with Repeat One; other repeat kinds are skipped.
            If par.Repeat = RepeatableType.One Then ret += 1
        Next
        Return ret
    End Function
    Friend Function GetMaxCount() As Int32
        If ParameterList.Count = 0 Then Return 0
        ' A trailing OptionalList makes the maximum 999, so three parameters ending in one give
        ' 999, not 3.
        If ParameterList(ParameterList.Count - 1).Repeat = RepeatableType.OptionalList Then Return 999
        Return ParameterList.Count
    End Function
    Friend Sub AddParameters(ParamArray paramItems() As Parameter)
        For n = 0 To paramItems.Length - 1
            ParameterList.Add(paramItems(n))
        Next
    End Sub
    Public Sub AddParameter(name As String, value As CALObject.Value, repeatableType As RepeatableType, variable As Boolean)

        Dim parm As New References.Parameter
        With parm
            .Name = name
            .Value = value
            .Repeat = repeatableType
            .Variable = variable
        End With
        Me.ParameterList.Add(parm)
    End Sub
End Class


End Namespace
