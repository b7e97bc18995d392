' Tool-window entry for one guideline-check finding: the base class locates it in a document, and
' this class adds the object name, the type, the number and the known and critical flags.
Imports RalvaRel.Navgate.Editor.Classes

Namespace Classes
    Public NotInheritable Class ObjectManagerCheckGuidelinesEntry
        Inherits ObjectManagerToolWindowEntryBase

#Region "constructor"

        Public Sub New(calDockSite2 As CALDockSite, calEditorDocument As RalvaRel.Navgate.CALSyntaxLanguage.Actipro.CALEditorDocument, objectName2 As String, displayLine2 As Integer, displayCharacter2 As Integer, comment2 As String, type2 As String, commentNo2 As Integer, known2 As Boolean, critical2 As Boolean)
            MyBase.New(calDockSite2, calEditorDocument, displayLine2, displayCharacter2)
            Me.ObjectName = objectName2
            ' Overwrites the trimmed source line that the base constructor stored, so Comment
            ' holds comment2 instead.
            Me.Comment = comment2
            Me.Type = type2
            Me.CommentNo = commentNo2
            Me.Known = known2
            Me.Critical = critical2
        End Sub

#End Region

#Region "Properties"


        Public Property Type As String

        Public Property CommentNo As Integer

        Public Property Known As Boolean

        Public Property Critical As Boolean

#End Region

    End Class
End Namespace
