#Region "Namespaces"

Imports ActiproSoftware.Text.Analysis
Imports ActiproSoftware.Text.Lexing
Imports ActiproSoftware.Text.Lexing.Implementation
Imports ActiproSoftware.Text.Parsing
Imports ActiproSoftware.Text.Tagging.Implementation
Imports ActiproSoftware.Windows.Controls.SyntaxEditor
Imports ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting
Imports ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting.Implementation
Imports ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt
Imports ActiproSoftware.Windows.Controls.SyntaxEditor.Outlining

#End Region

Namespace Actipro

''' <summary>
''' The C/AL syntax language: registers the lexer, the parser and the editor services.
''' </summary>
Public NotInheritable Class CAL
    Inherits ActiproSoftware.Text.Implementation.SyntaxLanguage

    ''' <summary>
    ''' The language key is the class name, so every instance of this language registers under the
    ''' key CAL.
    ''' </summary>
    Public Sub New()
        MyBase.New(GetType(CAL).Name)

        ' The lexer's tokens carry lexical state ids from CalLexicalStateIds as their token ids;
        ' CALTokenTagger maps those ids to the classifications whose styles are registered below.
        Me.RegisterService(Of ILexer)(New CALLexer())
        Me.RegisterService(New TokenTaggerProvider(Of CALTokenTagger)())
        ' The styles of the classifications CALTokenTagger gives; a style registered before stays.
        AmbientHighlightingStyleRegistry.Instance.Register(ClassificationTypes.Comment, New HighlightingStyle(Media.Colors.Green))
        AmbientHighlightingStyleRegistry.Instance.Register(ClassificationTypes.String, New HighlightingStyle(Media.Colors.Maroon))
        AmbientHighlightingStyleRegistry.Instance.Register(ClassificationTypes.Keyword, New HighlightingStyle(Media.Colors.Blue))
        ' CALLexer's TokenIdProvider returns Nothing, so the ids its tokens carry are served to
        ' the editor through this provider instead.
        Me.RegisterService(Of LexicalStateIdProviderBase)(New CalLexicalStateIds())
        ' CALParser returns Nothing for a document that is not a CALEditorDocument or that is
        ' closed, so no parse data is made for such a document.
        Me.RegisterService(Of IParser)(New CALParser())
        Me.RegisterService(Of IOutliner)(New Outliner())
        Me.RegisterService(Of IIndentProvider)(New IndentProvider())
        Me.RegisterService(Of IStructureMatcher)(New CALStructureMatcher())
        ' Draws the structure matcher's result for the caret's offset.
        Me.RegisterService(New TextViewTaggerProvider(Of DelimiterHighlightTagger)(GetType(DelimiterHighlightTagger)))
        Me.RegisterService(Of ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt.Implementation.QuickInfoProviderBase)(New CALQuickInfoProvider())
        Me.RegisterService(Of ICodeSnippetProvider)(New ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt.Implementation.CodeSnippetProvider())

        ' One provider instance is registered under three service types, so the document's text
        ' changes and the view's selection changes reach the same object that shows parameter
        ' info.
        Dim parameterInfoProvider As New ParameterInfoProvider()
        Me.RegisterService(Of IParameterInfoProvider)(parameterInfoProvider)
        Me.RegisterService(Of IEditorDocumentTextChangeEventSink)(parameterInfoProvider)
        Me.RegisterService(Of IEditorViewSelectionChangeEventSink)(parameterInfoProvider)

        Me.RegisterService(Of INavigableSymbolProvider)(New NavigableSymbolProvider())
        Me.RegisterService(Of IEditorViewMouseInputEventSink)(New MouseInputSink())
    End Sub

End Class

End Namespace
