' A dialog that asks for a line number, with a caption showing the valid range from 1 to
' NoOfLines. The caller sets NoOfLines before showing it and reads LineNo once it returns True
' from the OK button.
Imports System.Windows.Controls
Imports System.Windows.Input

Partial Public Class GoToLine
    Implements System.ComponentModel.INotifyPropertyChanged

    Public Property NoOfLines As Integer
    Public Property LineNo As Integer

#Region "Construction"
    Public Sub New()
        InitializeComponent()
    End Sub
#End Region

#Region "LineNoInput"

#Region "Implements INotifyPropertyChanged"
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler _
    Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
#End Region

Public ReadOnly Property Caption As String
        Get
            ' For example, NoOfLines = 250 gives "_Line number (1 - 250):".
            Return $"_Line number (1 - {NoOfLines}):"
        End Get

    End Property

    Private Sub GoToLine_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' A Nothing property name tells bindings that every property changed, so Caption is read
        ' again with the NoOfLines value set after construction.
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(Nothing))
        MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub

    Private Sub LineNoGotFocus(sender As Object, e As System.Windows.RoutedEventArgs)
        Dim TextBox As TextBox

        TextBox = sender
        ' Selecting the whole text on focus lets typed digits replace the previous number.
        TextBox.SelectAll()
    End Sub

    Private Sub OkClick(sender As Object, e As System.Windows.RoutedEventArgs)
        DialogResult = True
    End Sub


#End Region

End Class
