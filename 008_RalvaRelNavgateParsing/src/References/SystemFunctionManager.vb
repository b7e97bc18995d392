' Shared registry of system functions and of member tables, looked up by value type, by integer
' key for types and by integer key for objects. The shared constructor creates every dictionary
' and Instances set empty before first use, so the getters can run before anything is registered.
' SystemFunctions and SystemFunctionsInScope are separate sets.
Namespace References

    Public NotInheritable Class SystemFunctionManager

        Friend Shared Property FunctionsByName As Dictionary(Of String, OptionsEntity)

        Friend Shared Property MembersByValueType As Dictionary(Of CALObject.ValueType, References.Members)
        Friend Shared Property TypeMembers As Dictionary(Of Integer, References.Members)
        Friend Shared Property ObjectMembers As Dictionary(Of Integer, References.Members)

        Public Shared Property SystemFunctions As RalvaRel.Navgate.Parsing.Identification.Instances
        Public Shared Property SystemFunctionsInScope As RalvaRel.Navgate.Parsing.Identification.Instances

        Shared Sub New()
            FunctionsByName = New Dictionary(Of String, OptionsEntity)
            MembersByValueType = New Dictionary(Of CALObject.ValueType, References.Members)
            TypeMembers = New Dictionary(Of Integer, Members)
            ObjectMembers = New Dictionary(Of Integer, Members)
            SystemFunctions = New Identification.Instances
            SystemFunctionsInScope = New Identification.Instances
        End Sub


        ''' <summary>
        ''' A value type that is not registered returns Nothing instead of raising
        ''' KeyNotFoundException.
        ''' </summary>
        Friend Shared Function GetMembersByValueType(valueType As CALObject.ValueType) As Members

            If MembersByValueType.ContainsKey(valueType) Then Return MembersByValueType.Item(valueType)
            Return Nothing

        End Function


        ''' <summary>
        ''' Looks up ObjectMembers only, returning Nothing for an unknown key. TypeMembers is not
        ''' consulted.
        ''' </summary>
        Friend Shared Function GetObjectMembers(valueType As Integer) As Members

            If ObjectMembers.ContainsKey(valueType) Then Return ObjectMembers.Item(valueType)
            Return Nothing

        End Function

    End Class

End Namespace
