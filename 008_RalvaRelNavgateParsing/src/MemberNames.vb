''' <summary>
''' Converts member names into the form they are stored under.
''' </summary>
Friend NotInheritable Class MemberNames

    ''' <summary>
    ''' Upper case, the form of member keys.
    ''' </summary>
    Friend Const KeyForm As VbStrConv = VbStrConv.Uppercase

    Friend Shared Function Transform(name As String, mode As VbStrConv) As String
        Return StrConv(name, mode)
    End Function

End Class
