' Search hit in the tool window, carrying only what the base class derives: document, position and
' the trimmed source line as Comment.
Namespace Classes
    Public NotInheritable Class ObjectManagerSearchEntry
        Inherits ObjectManagerToolWindowEntryBase

        Public Sub New(calDockSite2 As CALDockSite, calEditorDocument As RalvaRel.Navgate.CALSyntaxLanguage.Actipro.CALEditorDocument, displayLine2 As Integer, displayCharacter2 As Integer)
            MyBase.New(calDockSite2, calEditorDocument, displayLine2, displayCharacter2)
        End Sub

    End Class
End Namespace
