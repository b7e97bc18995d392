' A drop-down editor for choosing a filter type, whose list of choices depends on the Fields flag.
' When Fields changes, a dependency-property callback rebuilds the list of names. The list is then
' published through FilterTypeItemSource with a PropertyChanged notification so that the bound
' list refreshes. The chosen value lives in the FilterType dependency property.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports RalvaRel.Navgate.Parsing.CALObject


Public NotInheritable Class FilterTypeEditor
    Implements System.ComponentModel.INotifyPropertyChanged
    ''' <summary>
    ''' Holds the option names offered to the type selector. It is replaced as a whole list and
    ''' never edited in place, so each rebuild reaches the view through the setter's
    ''' PropertyChanged.
    ''' </summary>
    Private _filterTypeItemSource As List(Of String)

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Property FilterTypeItemSource() As List(Of String)
        Get
            Return Me._filterTypeItemSource
        End Get
        Set(value As List(Of String))
            Me._filterTypeItemSource = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("FilterTypeItemSource"))
        End Set
    End Property

    ''' <summary>
    ''' The registered default is False, so assigning False first does not fire OnFieldsChanged. The
    ''' constructor covers that case.
    ''' </summary>
    Private Shared ReadOnly FieldsProperty As DependencyProperty = DependencyProperty.Register("Fields", GetType(Boolean), GetType(FilterTypeEditor), New FrameworkPropertyMetadata(New PropertyChangedCallback(AddressOf OnFieldsChanged)))

    Private Shared ReadOnly FilterTypePoperty As DependencyProperty = DependencyProperty.Register("FilterType", GetType(FilterType), GetType(FilterTypeEditor))

    Public Shadows Property Fields As Boolean   'only an (independent) BoolProperty causes the itemssource of a contentcontrol to be updated
        Get
            Return Me.GetValue(FieldsProperty)
        End Get
        Set(value As Boolean)
            Me.SetValue(FieldsProperty, value)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Fields"))
        End Set
    End Property

    Public Property FilterType As FilterType
        Get
            Return Me.GetValue(FilterTypePoperty)
        End Get
        Set(value As FilterType)
            Me.SetValue(FilterTypePoperty, value)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("FilterType"))
        End Set
    End Property

    ''' <summary>
    ''' Runs for changes made through bindings as well as through the setter. It swaps in a fresh
    ''' list that matches the new flag.
    ''' </summary>
    Private Shared Sub OnFieldsChanged(source As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim control = CType(source, FilterTypeEditor)
        control.FilterTypeItemSource = NewFilterTypeItemSource(e.NewValue)
    End Sub

    ''' <summary>
    ''' Builds the options in a fixed order. For example, True gives CONST, FILTER, FIELD, and False
    ''' gives only CONST, FILTER.
    ''' </summary>
    Private Shared Function NewFilterTypeItemSource(withFields As Boolean) As List(Of String)
        Dim itemSource As New List(Of String)
        itemSource.Add("CONST")
        itemSource.Add("FILTER")
        If (withFields) Then
            itemSource.Add("FIELD")
        End If

        Return itemSource
    End Function

    Public Sub New()
        InitializeComponent()

        ' Fields starts at False, which never triggers the callback. Without this step the
        ' selector would have no items until Fields became True.
        If FilterTypeItemSource Is Nothing Then
            FilterTypeItemSource = NewFilterTypeItemSource(False)
        End If
    End Sub
End Class
