Imports System.Collections.ObjectModel

Namespace CALObject.Properties
''' <summary>   A property whose value is a list of field names, separated as PropertyView reads them.   </summary>
Public NotInheritable Class PropertyFieldList
    Inherits PropertyBase

    Public Property Fields As New Collection(Of Field)

    ''' <summary>   The value as written; setting it reads the fields again.   </summary>
    Public Property FieldsString As String
        Get
            RebuildText()
            Return Text
        End Get
        Set(ByVal value As String)
            Text = value
            ParseText()
        End Set
    End Property

    Friend Overrides Sub ParseText()
        Fields = New Collection(Of Field)
        If String.IsNullOrEmpty(Text) Then Return
        For Each name As String In Split(Text, StaticInitializer.awo(ChrW(19)))
            Dim field As New Field
            field.Name = name
            Fields.Add(field)
        Next
    End Sub

    Friend Overrides Sub RebuildText()
        Text = String.Join(StaticInitializer.awo(ChrW(19)), Fields.Select(Function(field) field.Name))
    End Sub

End Class
End Namespace
