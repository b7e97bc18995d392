Namespace CALObject.Properties
''' <summary>
''' The permission an element needs: an object type and number and the rights on it, written
''' "type no=rights" with the rights letters of PropertyPermissions.
''' </summary>
Public NotInheritable Class PropertyAccessByPermission
    Inherits PropertyBase

    ''' <summary>
    ''' ObjectType is parsed by enum name, ignoring case, and written back by its enum name through
    ''' String.Format.
    ''' </summary>
    Public Property ObjectType As PermissionType
    Public Property ObjectNo As Integer
    Public Property CanRead As Boolean
    Public Property CanInsert As Boolean
    Public Property CanModify As Boolean
    Public Property CanDelete As Boolean
    Public Property CanExecute As Boolean

    ''' <summary>
    ''' Example: "TableData 18=MR" has its space at 10 and '=' at 13, so ObjectNo is Mid(Text, 11,
    ''' 2) = 18, and the rights "MR" set CanRead and CanModify.
    ''' </summary>
    Friend Overrides Sub ParseText()
        Dim separator As Integer = InStr(Text, " ")
        Dim equals As Integer = InStr(Text, "=")
        ObjectType = CType([Enum].Parse(GetType(PermissionType), Left(Text, separator - 1), True), PermissionType)
        ObjectNo = CInt(Mid(Text, separator + 1, equals - separator - 1))
        Dim rights As String = Mid(Text, equals + 1)
        CanRead = rights.Contains("M")
        CanInsert = rights.Contains("V")
        CanModify = rights.Contains("R")
        CanDelete = rights.Contains("[")
        CanExecute = rights.Contains("X")
    End Sub

    ''' <summary>
    ''' Letters always come out in the fixed order M, V, R, [, X, so "RM" parsed and rebuilt becomes
    ''' "MR".
    ''' </summary>
    Friend Overrides Sub RebuildText()
        Text = String.Format("{0} {1}={2}{3}{4}{5}{6}", ObjectType, ObjectNo, If(CanRead, "M", ""), If(CanInsert, "V", ""), If(CanModify, "R", ""), If(CanDelete, "[", ""), If(CanExecute, "X", ""))
    End Sub

End Class
End Namespace
