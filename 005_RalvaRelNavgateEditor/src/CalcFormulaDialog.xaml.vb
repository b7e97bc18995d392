' A modal dialog for editing a calc-formula property, built like the access-by-permission dialog.
' The setter wraps the property in a DialogCalcFormula exposed as ItemsSource, and the getter
' writes the edits back onto the stored instance. The constructor fills Methods with a fixed list
' of method names for a selection list. OK sets DialogResult, while Cancel just closes.
Imports System.ComponentModel
Imports System.Windows
Imports RalvaRel.Navgate.Parsing

Public NotInheritable Class CalcFormulaDialog
    Implements INotifyPropertyChanged


    Public Event PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

    Public Property ItemsSource As Dialogs.Classes.DialogCalcFormula
    Public Property Methods As List(Of String)

    Public Property PropertyCalcFormula As CALObject.Properties.PropertyCalcFormula
        Get
            ' Reading mutates and returns the object given to the setter, so the setter must have
            ' run before this.
            Return ItemsSource.PropertyCalcFormula(_propertyCalcFormula)
        End Get
        Set(value As CALObject.Properties.PropertyCalcFormula)
            _propertyCalcFormula = value
            ItemsSource = New Dialogs.Classes.DialogCalcFormula(value)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("ItemsSource"))
        End Set
    End Property

    Private _propertyCalcFormula As CALObject.Properties.PropertyCalcFormula

    Private Sub Ok_Click(sender As Object, e As RoutedEventArgs)
        Me.DialogResult = True
        Me.Close()
    End Sub

    Private Sub Cancel_Click(sender As Object, e As RoutedEventArgs)
        Me.Close()
    End Sub

    Public Sub New()
        InitializeComponent()
        ' The list is hard-coded, so any method name not added here cannot be offered by the
        ' dialog.
        Methods = New List(Of String)
        Methods.Add("Sum")
        Methods.Add("Average")
        Methods.Add("Exist")
        Methods.Add("Count")
        Methods.Add("Min")
        Methods.Add("Max")
        Methods.Add("Lookup")
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Methods"))
    End Sub


    Private Sub CalcFormulaDialog_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Method.Focus()
    End Sub
End Class
