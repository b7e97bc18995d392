' Lets dialogs and bindings edit filter lists as objects or as text. DialogFilters keeps
' DialogFilter rows in Items and builds them from parser Filter objects. ObjectFilters turns the
' rows back into Filter objects and keeps only rows with a field name. ToString writes each row as
' FieldName=Type(Value), separated by commas, and ParseNewItems reads such text with a PropReader,
' letting DialogFilter.SaveFilterPart consume one filter at a time. The same parse serves
' ParseText and the validation rule. DialogFilter raises change events for two computed visibility
' properties whenever FilterType is set.
Imports System.ComponentModel
Imports System.Text
Imports System.Collections.ObjectModel
Imports System.Windows
Imports RalvaRel.Navgate.Parsing.CALObject
Imports RalvaRel.Navgate.Parsing.CALObject.Properties
Namespace Dialogs.Classes
    Public NotInheritable Class DialogFilters
        Public Sub New()
            Items = New ObservableCollection(Of DialogFilter)
        End Sub
        Public Sub New(ByVal filters As IEnumerable(Of Parsing.CALObject.Filter))
            Items = New ObservableCollection(Of DialogFilter)
            If filters IsNot Nothing Then
                For Each item In filters
                    Items.Add(New DialogFilter(item))
                Next
            End If
        End Sub
        Public Overrides Function ToString() As String
            Dim isFirstItem As Boolean = True
            Dim result As New StringBuilder

            For Each item In Items
                If isFirstItem = False Then result.Append(",")
                result.Append(item.ToString)
                isFirstItem = False
            Next
            Return result.ToString
        End Function
        Public Sub ParseText(ByVal newFilterString As String)
            Dim newItems As New ObservableCollection(Of DialogFilter)
            ParseNewItems(newFilterString, newItems)
            ' Replaces the Items instance instead of clearing it, so code holding the old
            ' collection keeps the old rows. The message returned by ParseNewItems is not used
            ' here, so after an invalid entry Items holds only the filters parsed before it.
            Items = newItems
        End Sub
        Public Shared Function ParseNewItems(ByVal newFilterString As String, ByRef newItems As ObservableCollection(Of DialogFilter)) As String
            Dim reader As New PropReader(newFilterString, New Parsing.Navigate.Location)
            ' An empty string skips the loop, giving no items and a Nothing result.
            While reader.OffSet < newFilterString.Length
                ' Every filter except the one at offset 0 starts by moving past the separator that
                ' follows the previous filter.
                If reader.OffSet <> 0 Then
                    reader.GotoNextCharacter()
                End If
                Dim newFilter As New DialogFilter
                Dim result As String = newFilter.SaveFilterPart(reader)
                If IsNothing(result) = False Then
                    ' Stops at the first filter that fails to parse. That filter is not added, but
                    ' newItems keeps the filters added before it.
                    Return result
                End If
                newItems.Add(newFilter)
            End While
            Return Nothing
        End Function
        Public Function ObjectFilters() As Collection(Of Parsing.CALObject.Filter)
            Dim result As New Collection(Of Parsing.CALObject.Filter)
            For Each item In Items
                ' Rows without a field name are dropped, so a blank grid row yields no Filter.
                If item.Filled = True Then
                    result.Add(item.Filter)
                End If
            Next
            Return result
        End Function
        Public Property Items() As ObservableCollection(Of DialogFilter)
    End Class
    Public NotInheritable Class DialogFilter
        Implements INotifyPropertyChanged
        Public Sub New()

        End Sub
        Public Sub New(ByVal filter As Parsing.CALObject.Filter)
            FieldName = filter.FieldName
            FilterType = filter.FilterType
            Value = filter.Value
            ValueIsFilter = filter.ValueIsFilter
            UpperLimit = filter.UpperLimit
        End Sub
        Public Overrides Function ToString() As String
            ' For example, FieldName "No.", FilterType Const and Value "10000" give
            ' "No.=Const(10000)". The UpperLimit and ValueIsFilter flags are not written, so
            ' parsing this text back leaves both False.
            Return String.Format("{0}={1}({2})", FieldName, FilterType, Value)
        End Function
        Public Function Filter() As Parsing.CALObject.Filter
            Dim result As New Parsing.CALObject.Filter
            result.FieldName = FieldName
            result.FilterType = FilterType
            result.Value = Value
            result.ValueIsFilter = ValueIsFilter
            result.UpperLimit = UpperLimit
            Return result
        End Function
        ''' <summary>
        ''' Consumes one filter from the reader's current offset and moves the offset past it. It
        ''' returns Nothing on success, or a message when the type text is not recognised.
        ''' </summary>
        Public Function SaveFilterPart(ByVal reader As PropReader) As String
            ' The field name is read up to the delimiter given to Read, and the type text is read
            ' up to the next delimiter.
            FieldName = reader.Read(61)
            Dim filterTypeString As String = reader.Read(40)
            ' Digits map directly, and otherwise any lowercase prefix of a keyword matches. The
            ' order of the cases decides ties: "f" and "fi" resolve to Filter, "fie" to Field, and
            ' an empty type matches Const because Left of zero length is empty.
            Select Case filterTypeString.ToLower
                Case Is = "0" : FilterType = FilterType.[Const]
                Case Is = "1" : FilterType = FilterType.Filter
                Case Is = "2" : FilterType = FilterType.Field

                Case Is = Left("const", Len(filterTypeString)) : FilterType = FilterType.[Const]
                Case Is = Left("filter", Len(filterTypeString)) : FilterType = FilterType.Filter
                Case Is = Left("field", Len(filterTypeString)) : FilterType = FilterType.Field
                Case Else : Return String.Format("'{0}' is not an option." & vbCrLf & vbCrLf & "The existing options are:" & vbCrLf & vbCrLf & "CONST, FILTER", filterTypeString)
            End Select
            ' When present, each keyword is skipped together with the one character after it.
            If reader.BaMid(reader.OffSet, 10) = "UPPERLIMIT" Then
                UpperLimit = True
                reader.OffSet += 11
            End If
            If reader.BaMid(reader.OffSet, 6) = "FILTER" Then
                ValueIsFilter = True
                reader.OffSet += 7
            End If
            Value = Parsing.CALObject.Filter.GetFilterValue(reader)
            ' Each keyword skipped one opening character earlier, so one more character is skipped
            ' after the value for each keyword present. The increment below then steps over the
            ' final character of the filter part.
            If ValueIsFilter = True Then
                reader.OffSet += 1
            End If
            If UpperLimit = True Then
                reader.OffSet += 1
            End If

            reader.OffSet += 1

            Return Nothing
        End Function
        Public Function Filled() As Boolean
            ' A Nothing or empty FieldName marks the row as unfilled.
            Return Not String.IsNullOrEmpty(FieldName)
        End Function
        Public Property FieldName As String
        Public Property FilterType As FilterType
            Get
                Return _filterType
            End Get
            Set(ByVal value As FilterType)
                _filterType = value
                ' Only the two visibility properties computed from FilterType are notified, not
                ' FilterType itself.
                RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("FilterValueControlVisible"))
                RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("FieldNameControlVisible"))
            End Set
        End Property
        Public Property Value As String
        ''' <summary>
        ''' Set only by the Filter constructor and by SaveFilterPart, and carried back through
        ''' Filter(), so they survive object round trips but not text round trips.
        ''' </summary>
        Private Property ValueIsFilter As Boolean
        Private Property UpperLimit As Boolean
        ''' <summary>
        ''' Field type shows the field-name control and hides the value control; every other type
        ''' does the reverse, so exactly one of the two is visible.
        ''' </summary>
        Public ReadOnly Property FilterValueControlVisible() As Visibility
            Get
                If FilterType = Parsing.CALObject.FilterType.Field Then
                    Return Visibility.Collapsed
                End If
                Return Visibility.Visible
            End Get
        End Property
        Public ReadOnly Property FieldNameControlVisible() As Visibility
            Get
                If FilterType = Parsing.CALObject.FilterType.Field Then
                    Return Visibility.Visible
                End If
                Return Visibility.Collapsed
            End Get
        End Property
        Private _filterType As FilterType
        Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

    End Class
End Namespace
