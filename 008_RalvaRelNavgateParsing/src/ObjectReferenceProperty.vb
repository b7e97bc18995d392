' Holds a table reference stored as a number in Text. ParseText reads that number into _TableNo,
' and GetReferences reports it. The property-grid members show the table's name and accept a name
' or a cached number. A grid edit stores the resolved number and then calls RebuildText.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports RalvaRel.Navgate.Parsing.CALObject
Imports RalvaRel.Navgate.Parsing.CALObject.Properties
Imports RalvaRel.Navgate.Parsing.References

Friend NotInheritable Class ObjectReferenceProperty
    Inherits PropertyBase

    Private _TableNo As Int32

    Friend Overrides Sub ParseText()
        ' When Text is not an integer, TryParse leaves _TableNo at 0, which GetReferences treats
        ' as no reference.
        Integer.TryParse(Text, _TableNo)
    End Sub

    Friend Overrides Sub GetReferences(ByVal existingReferences As StringCollection, ByVal references As Collection(Of Reference))
        If _TableNo <> 0 Then
            SaveReference(existingReferences, references, ObjectType.Table, _TableNo, "", False)
        End If
    End Sub

    Friend Overrides Function ValidPropertyGridValue(ByVal propertyValue As Object) As Boolean
        If IsNothing(propertyValue) Then
            Return True
        End If
        ' A table name that resolves to a number is accepted before any numeric check is made.
        If ReferenceManager.ObjectNoOfInputName(ObjectType.Table, propertyValue.ToString) <> 0 Then
            Return True
        End If
        Dim number As Int32
        If Integer.TryParse(propertyValue.ToString, number) Then
            Return ReferenceManager.HasCachedObject(ObjectType.Table, number)
        End If
        Return False
    End Function

    Friend Overrides Property PropertyGridValue() As Object
        Get
            Return ReferenceManager.GetObjectName(ObjectType.Table, _TableNo)
        End Get
        Set(ByVal value As Object)
            Dim TableNo As Int32 = ReferenceManager.ObjectNoOfInputName(ObjectType.Table, CStr(value))
            ' An input that cannot be resolved (number 0) leaves _TableNo and Text unchanged.
            If TableNo <> 0 Then
                _TableNo = TableNo
                RebuildText()
            End If
        End Set
    End Property
End Class
