Imports System.Windows.Input
Imports RalvaRel.Navgate.CALSyntaxLanguage
Imports RalvaRel.Navgate.CALSyntaxLanguage.Actipro
Imports RalvaRel.Navgate.Editor.Properties
Imports RalvaRel.Navgate.Parsing.ObjectTree
Imports RalvaRel.Navgate.Parsing

Namespace Commands

    ''' <summary>
    ''' Opens the dialog of the property at the caret, as the grid's dialog button does, and writes
    ''' an accepted value back into the code (F2).
    ''' </summary>
    Friend NotInheritable Class CommandEditProperty : Implements ICommand

        ''' <summary>
        ''' The editor whose document, caret and parse data the command reads; it is also handed to
        ''' the property dialog.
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
        ''' With Parsing.Settings.ErrorHandling on, any exception of the command ends in a beep;
        ''' with it off, the exception reaches the caller of Execute.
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
            ' The snapshot is taken once, so the caret lookup and the document update below work
            ' on the same text.
            Dim snapshot As ActiproSoftware.Text.ITextSnapshot = _calEditor.CALEditorDocument.CurrentSnapshot
            Dim parseData As CALParseData = EditorFunctions.GetParseData(snapshot)
            ' The caret offset is mapped back to the snapshot the parse data was built from,
            ' because the object tree holds offsets of that text; a node that is not an
            ' ObjectNodeProperty gives Nothing, and the command does nothing.
            Dim node As ObjectNodeProperty = TryCast(parseData.Parser.ObjectTree.FindDescendantNode(parseData.OldOffset(snapshot, _calEditor.CALSyntaxEditor.Caret.Offset)), ObjectNodeProperty)
            If node IsNot Nothing AndAlso node.Property IsNot Nothing Then
                ' Only a True result from the dialog leads to an update, so a dialog that returns
                ' False leaves the code untouched.
                If PropertyGridOnDialogProvider.PropertyGridOnDialog(node.Property, _calEditor) Then
                    ' The updater gets the same two snapshots between which the caret offset was
                    ' translated above.
                    Dim documentUpdater As New DocumentUpdater(snapshot, parseData.Snapshot)
                    documentUpdater.RefreshProperty(node.Property.Parent, True)
                End If
            End If
        End Sub

    End Class

End Namespace
