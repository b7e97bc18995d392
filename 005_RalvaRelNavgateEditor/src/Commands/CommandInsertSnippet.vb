' Rebuilds the snippet tree of the shared GlobalVariables.CALLanguage from the .snippet files in
' Settings.SnippetFolder each time it runs, then opens the active view's insert-snippet prompt
' over that tree. The folder is read again on every execution, so snippet files added or changed
' while the program runs appear the next time. The provider's RootFolder is replaced rather than
' merged, so it ends up holding only what this run loaded. With Settings.ErrorHandling on, a
' failure such as a missing folder beeps; otherwise it propagates.
Imports Microsoft.VisualBasic.FileIO

Imports System.Windows.Input

Imports ActiproSoftware.Windows.Controls.SyntaxEditor

Imports RalvaRel.Navgate.Parsing
Imports RalvaRel.Navgate.Parsing.ObjectTree

Namespace Commands
    ''' <summary>
    ''' Opens the SyntaxEditor snippet-insertion prompt over the snippets of Settings.SnippetFolder.
    ''' It takes no parameter and is always enabled.
    ''' </summary>
    Friend NotInheritable Class CommandInsertSnippet : Implements ICommand

        Private ReadOnly _calEditor As CALEditor

        Public Sub New(ByVal calEditor2 As CALEditor)
            _calEditor = calEditor2
        End Sub

        Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
            Return True
        End Function

        Public Event CanExecuteChanged(sender As Object, e As EventArgs) Implements ICommand.CanExecuteChanged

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
            ' The language's snippet provider offers the snippet folder's snippets as they are now.
            Dim folder As New IntelliPrompt.Implementation.CodeSnippetFolder("Snippets")
            ' One serializer is reused for every file.
            Dim serializer As New IntelliPrompt.Implementation.CodeSnippetSerializer()
            ' GetFiles with a pattern searches only the top level of the folder. All snippets
            ' found are flattened into the single folder named "Snippets", with no subfolders.
            For Each file As String In IO.Directory.GetFiles(Parsing.Settings.SnippetFolder, "*.snippet")
                Dim snippets = serializer.LoadFromFile(file)
                ' A file that yields no collection is skipped rather than stopping the loop.
                If snippets Is Nothing Then Continue For
                For Each snippet In snippets
                    folder.Items.Add(snippet)
                Next
            Next
            ' The root folder must be replaced before the session is requested, because the
            ' session draws its list from this provider.
            Classes.GlobalVariables.CALLanguage.GetService(Of IntelliPrompt.ICodeSnippetProvider)().RootFolder = folder
            _calEditor.CALSyntaxEditor.ActiveView.IntelliPrompt.RequestInsertSnippetSession()
        End Sub

    End Class


End Namespace
