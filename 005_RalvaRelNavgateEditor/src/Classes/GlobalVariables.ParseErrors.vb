' Keeps one shared, observable list of parse errors for all open editor documents. Each document's
' errors are found by a DocumentId equal to that document's hash code. AddErrors replaces a
' document's errors with a fresh set, RemoveErrors drops them, and both then raise RefreshErrors
' so listeners can reread ParseErrors, which stays Nothing until the first AddErrors call.
Imports System.Collections.ObjectModel

Namespace Classes
    Partial Public NotInheritable Class GlobalVariables

        Public Shared ReadOnly Property ParseErrors As IEnumerable(Of RalvaRel.Navgate.CALSyntaxLanguage.Actipro.CALParseError)
            Get
                Return _parseErrors
            End Get
        End Property

        ''' <summary>
        ''' The For Each casts each item of parseErrors2 to CALParseError, so any other IParseError
        ''' type throws InvalidCastException. Old errors are removed before the new ones are added,
        ''' so calling this twice for one document leaves only the second set.
        ''' </summary>
        Public Shared Sub AddErrors(parseErrors2 As IEnumerable(Of ActiproSoftware.Text.Parsing.IParseError), calEditorDocument As RalvaRel.Navgate.CALSyntaxLanguage.Actipro.CALEditorDocument)
            Dim index As Integer

            If IsNothing(_parseErrors) Then
                _parseErrors = New ObservableCollection(Of RalvaRel.Navgate.CALSyntaxLanguage.Actipro.CALParseError)
            Else
                Do While (index < _parseErrors.Count)
                    If IsNothing(_parseErrors(index).DocumentId) OrElse _parseErrors(index).DocumentId = calEditorDocument.GetHashCode Then
                        _parseErrors.RemoveAt(index)
                    Else
                        index += 1
                    End If
                Loop
            End If

            For Each parseError As RalvaRel.Navgate.CALSyntaxLanguage.Actipro.CALParseError In parseErrors2
                If Not IsNothing(parseError.DocumentId) Then
                    _parseErrors.Add(parseError)
                End If
            Next
            RaiseEvent RefreshErrors(Nothing, Nothing)

        End Sub

        Public Shared Sub RemoveErrors(document As RalvaRel.Navgate.CALSyntaxLanguage.Actipro.CALEditorDocument)
            Dim index As Integer

            If Not IsNothing(_parseErrors) Then
                Do While (index < _parseErrors.Count)
                    If IsNothing(_parseErrors(index).DocumentId) OrElse _parseErrors(index).DocumentId = document.GetHashCode Then
                        _parseErrors.RemoveAt(index)
                    Else
                        index += 1
                    End If
                Loop
            End If
            RaiseEvent RefreshErrors(Nothing, Nothing)

        End Sub

#Region " Variables "

        Private Shared _parseErrors As ObservableCollection(Of RalvaRel.Navgate.CALSyntaxLanguage.Actipro.CALParseError)

#End Region

    End Class
End Namespace
