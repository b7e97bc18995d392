' Holds table permissions for a dialog grid. DialogPermissions is a plain observable collection
' with no conversion logic. Each DialogPermission maps a parser Permission to a row showing the
' table number, a looked-up table name and four access flags, and Permission() maps the row back.
Imports System.Collections.ObjectModel
Namespace Dialogs.Classes
    Public NotInheritable Class DialogPermissions
        Inherits ObservableCollection(Of DialogPermission)
        Public Sub New()
        End Sub
    End Class

    Public NotInheritable Class DialogPermission

        Public Sub New()
            ' A newly added row starts with all four rights granted.
            Read = True
            Insert = True
            Modify = True
            Delete = True
        End Sub
        Public Sub New(ByVal permission As Parsing.CALObject.Permission)
            TableNo = permission.ObjectNo
            ' The display name comes from a reference lookup. When that yields Nothing or empty,
            ' the number is shown instead, so an unknown table 18 displays as "18".
            TableName = Parsing.References.ReferenceManager.GetObjectName(Parsing.CALObject.ObjectType.Table, TableNo)
            If String.IsNullOrEmpty(TableName) = True Then
                TableName = TableNo.ToString
            End If
            Read = permission.Read
            Insert = permission.Insert
            Modify = permission.Modify
            Delete = permission.Delete
        End Sub
        Public Function Permission() As Parsing.CALObject.Permission
            Dim result As New Parsing.CALObject.Permission
            ' Only the number and flags are written back; TableName is for display only.
            result.ObjectNo = TableNo
            result.Read = Read
            result.Insert = Insert
            result.Modify = Modify
            result.Delete = Delete
            Return result
        End Function
        Public Property TableNo() As Integer
        Public Property TableName() As String
        Public Property Read As Boolean
        Public Property Insert As Boolean
        Public Property Modify As Boolean
        Public Property Delete As Boolean
    End Class
End Namespace
