' Declares what an object manager tool window entry exposes: document and object identifiers, a
' display line and character, a comment, and operations tied to CAL editor documents.
Imports ActiproSoftware.Text
Imports RalvaRel.Navgate.CALSyntaxLanguage.Actipro

Namespace Classes
  Public Interface IObjectManagerToolWindowEntry

#Region "Public Properties"

    Property DocumentId As Int32
    Property ObjectType As Int32
    Property ObjectNo As Int32
    Property DisplayLine As Integer
    Property DisplayCharacter As Integer
    Property Comment As String

#End Region 'Public Properties

#Region "Public Methods"

    ''' <summary>
    ''' Takes the snapshot the caller is working with and returns a TextPosition for the entry in
    ''' that text.
    ''' </summary>
    Function NewTextPosition(currentSnapshot As ITextSnapshot) As TextPosition

    Sub SetNewEditorDocument(calEditorDocument As CALEditorDocument)

#End Region 'Public Methods

  End Interface

End Namespace
