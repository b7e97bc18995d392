' A modal dialog for editing multilingual captions in a data grid. Assigning PropertyCaption
' builds a DialogCaptions wrapper and binds its caption rows. A blank row is added for every
' configured language that has no caption yet. The PropertyCaption getter returns the original
' object untouched, so callers obtain the edited result from ObjectsCaptions. OK, or Ctrl+Enter,
' sets DialogResult and closes.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports ActiproSoftware.Windows
Imports RalvaRel.Navgate.Parsing

Public NotInheritable Class CaptionDialog
    Implements INotifyPropertyChanged

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Property Captions As Dialogs.Classes.DialogCaptions
    Public Property ItemsSource As ObservableCollection(Of Dialogs.Classes.DialogCaption)

    Public Event PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

    Public Property PropertyCaption As CALObject.Properties.PropertyCaption
        Get
            Return _propertyCaption
        End Get
        Set(value As CALObject.Properties.PropertyCaption)
            _propertyCaption = value
            Captions = New Dialogs.Classes.DialogCaptions(value)
            ItemsSource = Captions.CaptionItems
            ' Each configured language id is matched against existing rows by parsing each row's
            ' LanguageCode as a Language enum value. Rows whose code does not parse are ignored.
            ' For example, with two configured ids and a caption only for the first, one blank row
            ' named after the second language is appended.
            For Each languageId As Integer In Settings.LanguagesIds
                Dim languageExists As Boolean = False
                For Each caption As Dialogs.Classes.DialogCaption In ItemsSource
                    Dim language As CALObject.Language
                    If [Enum].TryParse(caption.LanguageCode, language) Then
                        If CInt(language) = languageId Then
                            languageExists = True
                        End If
                    End If
                Next
                If languageExists = False Then
                    Dim caption As New Dialogs.Classes.DialogCaption
                    caption.LanguageCode = [Enum].GetName(GetType(CALObject.Language), languageId)
                    ItemsSource.Add(caption)
                End If
            Next
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("ItemsSource"))
        End Set
    End Property

    Private _propertyCaption As CALObject.Properties.PropertyCaption

    Private Sub Ok_Click(sender As Object, e As RoutedEventArgs)
        DialogResult = True
        Close()
    End Sub

    Private Sub Cancel_Click(sender As Object, e As RoutedEventArgs)
        Close()
    End Sub

    ''' <summary>
    ''' Builds the captions from the wrapper, which holds the grid edits. It needs PropertyCaption
    ''' to have been set, since Captions is only created there.
    ''' </summary>
    Public Function ObjectsCaptions() As CALObject.Captions
        Return Captions.Captions()
    End Function

    Private Sub CaptionDialog_KeyUp(sender As Object, e As KeyEventArgs) Handles Me.KeyUp
        ' Ctrl+Enter accepts the dialog, so a plain Enter can still be handled inside the grid.
        If (e.Key = Key.Enter) AndAlso ((Keyboard.IsKeyDown(Key.LeftCtrl) Or Keyboard.IsKeyDown(Key.RightCtrl))) Then
            DialogResult = True
            Close()
        End If
    End Sub

    Private Sub CaptionDialog_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        DataGrid.Focus()
        ' Places the caret in the first cell, so it assumes the grid has at least one row and one
        ' column when it loads.
        DataGrid.CurrentCell = New DataGridCellInfo(DataGrid.Items(0), DataGrid.Columns(0))
    End Sub


End Class
