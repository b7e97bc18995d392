' Validates binding text by running the same filter parse as DialogFilters. Parsed items are
' discarded, and SaveFilterPart's message becomes the validation error.
Imports System.Globalization
Imports System.Windows.Controls
Imports System.Collections.ObjectModel
Imports RalvaRel.Navgate.Editor.Dialogs.Classes.DialogFilters
Namespace Dialogs.Classes
    Public NotInheritable Class FiltersValidationRule
        Inherits ValidationRule
        Public Overrides Function Validate(value As Object, cultureInfo As CultureInfo) As ValidationResult
            Dim newItems As New ObservableCollection(Of DialogFilter)
            ' The shared ParseNewItems is called unqualified because of the Imports of
            ' DialogFilters. A Nothing result means every filter in the text parsed.
            Dim errorMessage As String = ParseNewItems(value.ToString, newItems)
            If IsNothing(errorMessage) = True Then
                Return New ValidationResult(True, Nothing)
            Else
                Return New ValidationResult(False, errorMessage)
            End If
        End Function
    End Class
End Namespace
