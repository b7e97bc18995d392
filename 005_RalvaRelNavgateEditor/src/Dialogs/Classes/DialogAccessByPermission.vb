' An editable, bindable copy of an access-by-permission property. The constructor copies the
' object type, number and five access flags out of the property. PropertyAccessByPermission writes
' them back into a given instance. ReferenceObjectType derives an object-type number from the
' permission type, so a change of ObjectType raises a change notification for that derived
' property.
Imports System.ComponentModel
Imports RalvaRel.Navgate.Parsing

Namespace Dialogs.Classes

Public NotInheritable Class DialogAccessByPermission
    Implements INotifyPropertyChanged

    Public Event PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

    Public Property ObjectType As CALObject.PermissionType
        Get
            Return _objectType
        End Get
        Set(value As CALObject.PermissionType)
            _objectType = value
            ' Only the derived ReferenceObjectType is announced, so bindings that depend on it
            ' refresh when the permission type changes. The other properties raise no
            ' notifications.
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("ReferenceObjectType"))
        End Set
    End Property
    Private _objectType As CALObject.PermissionType

    Public Property ObjectNo As Integer

    Public Property Read As Boolean
    Public Property Insert As Boolean
    Public Property Modify As Boolean
    Public Property Delete As Boolean
    Public Property Execute As Boolean

    ''' <summary>
    ''' Leaves every flag False, ObjectNo zero and ObjectType at the enum's default.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(propertyAccessByPermission2 As CALObject.Properties.PropertyAccessByPermission)
        ObjectType = propertyAccessByPermission2.ObjectType
        ObjectNo = propertyAccessByPermission2.ObjectNo
        Read = propertyAccessByPermission2.CanRead
        Insert = propertyAccessByPermission2.CanInsert
        Modify = propertyAccessByPermission2.CanModify
        Delete = propertyAccessByPermission2.CanDelete
        Execute = propertyAccessByPermission2.CanExecute
    End Sub

    ''' <summary>
    ''' Overwrites all seven values on the passed instance and returns that same instance rather
    ''' than a new one.
    ''' </summary>
    Public Function PropertyAccessByPermission(propertyAccessByPermission2 As CALObject.Properties.PropertyAccessByPermission) As CALObject.Properties.PropertyAccessByPermission
        propertyAccessByPermission2.ObjectType = ObjectType
        propertyAccessByPermission2.ObjectNo = ObjectNo
        propertyAccessByPermission2.CanRead = Read
        propertyAccessByPermission2.CanInsert = Insert
        propertyAccessByPermission2.CanModify = Modify
        propertyAccessByPermission2.CanDelete = Delete
        propertyAccessByPermission2.CanExecute = Execute
        Return propertyAccessByPermission2
    End Function

    Public ReadOnly Property ReferenceObjectType As Integer
        Get
            ' TableData maps to the Table object type. Every other permission type is passed
            ' through as its own integer value, so this relies on those values lining up with the
            ' object-type numbering.
            If ObjectType = CALObject.PermissionType.TableData Then
                Return CALObject.ObjectType.Table
            Else
                Return CType(ObjectType, Integer)
            End If
        End Get
    End Property

End Class


End Namespace
