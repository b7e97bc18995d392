' Lets a dialog edit a list of field names and turn it back into parser Field objects. The
' constructor wraps each incoming Field in a DialogField, and ObjectFields turns each DialogField
' back into a Field that carries only the name. ToString joins the names with commas, escaping
' each name against the comma, and ParseText reads that kind of text back and replaces the
' collection's contents. ParseText finishes parsing into a separate collection before it touches
' this one.
Imports System.Text
Imports System.Collections.ObjectModel
Imports RalvaRel.Navgate.Parsing.CALObject.Properties
Namespace Dialogs.Classes
    Public NotInheritable Class DialogFields
        Inherits ObservableCollection(Of DialogField)
        Public Sub New()
        End Sub
        Public Sub New(ByVal fields As IEnumerable(Of Parsing.CALObject.Field))
            ' A Nothing sequence gives an empty collection instead of an error.
            If fields IsNot Nothing Then
                For Each tableField In fields
                    ' Adds through Items, so no collection-changed notifications are raised while
                    ' the collection is built.
                    Items.Add(New DialogField(tableField))
                Next
            End If
        End Sub
        Public Function ObjectFields() As Collection(Of Parsing.CALObject.Field)
            Dim fields As New Collection(Of Parsing.CALObject.Field)
            For Each field In Me.Items
                ' Each Field is newly built from the row's name (see DialogField.Field), so
                ' members other than Name are not carried over.
                fields.Add(field.Field)
            Next
            Return fields
        End Function
        Public Overrides Function ToString() As String
            Dim isFirstItem As Boolean = True
            Dim result As New StringBuilder

            For Each field In Me.Items
                If isFirstItem = False Then result.Append(",")
                ' Only the comma is passed as the character to escape, because the comma is the
                ' separator this method writes between names.
                result.Append(Parsing.Parsing.ParseFunctions.Escape(field.Name, ","))
                isFirstItem = False
            Next
            Return result.ToString
        End Function
        Public Sub ParseText(ByVal newFilterString As String)
            Dim newItems As New ObservableCollection(Of DialogField)
            ' Parsing finishes before Clear, so if parsing throws, the current items are left as
            ' they were.
            ParseNewItems(newFilterString, newItems)
            Me.Clear()
            For Each item As DialogField In newItems
                ' Adds one item at a time through the collection, so bound views get a
                ' notification for each item.
                Me.Add(item)
            Next
        End Sub
        Private Shared Sub ParseNewItems(ByVal newFilterString As String, ByRef newItems As ObservableCollection(Of DialogField))

            Dim reader As New PropReader(newFilterString, New Parsing.Navigate.Location)

            Dim firstItem As Boolean = True
            While reader.Eos = False
                ' Every name after the first skips one character, the separator left after the
                ' previous name.
                If firstItem = False Then reader.OffSet += 1

                Dim field As New DialogField
                ' Reads one possibly escaped name, stopping at the delimiter given by the
                ' character codes passed.
                field.Name = reader.GetEscaped(34, 44)
                newItems.Add(field)

                firstItem = False
            End While
        End Sub
    End Class
    ''' <summary>
    ''' One editable row holding only a field name.
    ''' </summary>
    Public NotInheritable Class DialogField
        Public Sub New()
        End Sub
        Public Sub New(ByVal field As Parsing.CALObject.Field)
            Name = field.Name
        End Sub
        Public Sub New(ByVal fieldname As String)
            Name = fieldname
        End Sub
        ''' <summary>
        ''' Builds a new Field with only Name set; its other members keep their defaults.
        ''' </summary>
        Public Function Field() As Parsing.CALObject.Field
            Dim result As New Parsing.CALObject.Field
            result.Name = Me.Name

            Return result
        End Function
        Public Property Name As String
    End Class
End Namespace
