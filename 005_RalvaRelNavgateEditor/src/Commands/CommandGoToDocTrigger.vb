Imports System.Windows.Input
Imports RalvaRel.Navgate.CALSyntaxLanguage
Imports RalvaRel.Navgate.Parsing

Namespace Commands

    ''' <summary>
    ''' Moves to the documentation trigger of the object at the caret (Ctrl+Shift+D).
    ''' </summary>
    Friend NotInheritable Class CommandGoToDocTrigger : Implements ICommand

        ''' <summary>
        ''' The editor whose caret selects the object and whose position is moved.
        ''' </summary>
        Private ReadOnly _calEditor As CALEditor

        Public Sub New(ByVal calEditor2 As CALEditor)
            _calEditor = calEditor2
        End Sub

        Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
            Return True
        End Function

        Public Event CanExecuteChanged(sender As Object, e As EventArgs) Implements ICommand.CanExecuteChanged

        ''' <summary>
        ''' With Parsing.Settings.ErrorHandling set, a failure only beeps; otherwise the exception
        ''' leaves Execute.
        ''' </summary>
        Public Sub Execute(parameter As Object) Implements ICommand.Execute
            If Parsing.Settings.ErrorHandling Then
                SafeExecute()
            Else
                UnsafeExecute()
            End If
        End Sub

        Private Sub SafeExecute()
            Try
                UnsafeExecute()
            Catch ex As Exception
                Beep()
                Return
            End Try
        End Sub

        Private Sub UnsafeExecute()
            ' The parser of the current snapshot gives the object whose text holds the caret
            ' offset.
            Dim obj As CALObject.Obj = EditorFunctions.GetParser(_calEditor.CALEditorDocument.CurrentSnapshot).ObjAtOffset(_calEditor.CALSyntaxEditor.Caret.Offset)
            ' Both checks are needed: with no object at the caret, or an object without a
            ' documentation start location, the caret stays where it is.
            If obj IsNot Nothing AndAlso obj.DocumentationRange.StartLocation IsNot Nothing Then
                ' The position left is kept, as with Go To Line.
                _calEditor.SavePosition()
                ' Line and character come from the parsed start location of the documentation
                ' range, not from an offset.
                _calEditor.GotoPosition(obj.DocumentationRange.StartLocation.Position.Line, obj.DocumentationRange.StartLocation.Position.Character, True)
            End If
        End Sub

    End Class

End Namespace
