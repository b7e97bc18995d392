' Where-used hit: the base class supplies the location, and the caller supplies the referenced
' object's type, number and name plus the usage flags.
Namespace Classes
    Public NotInheritable Class ObjectManagerWhereUsedEntry
        Inherits ObjectManagerToolWindowEntryBase


#Region "constructor"

        Public Sub New(calDockSite2 As CALDockSite, calEditorDocument As RalvaRel.Navgate.CALSyntaxLanguage.Actipro.CALEditorDocument, objectType2 As Integer, objectNo2 As Integer, objectName2 As String, displayLine2 As Integer, displayCharacter2 As Integer, comment2 As String, type2 As String, name2 As String, temporary2 As Boolean, filled2 As Boolean, validated2 As Boolean)
            MyBase.New(calDockSite2, calEditorDocument, displayLine2, displayCharacter2)
            ' Replaces the ObjectType and ObjectNo that the base took from the document with the
            ' caller's values.
            Me.ObjectType = objectType2
            Me.ObjectNo = objectNo2
            Me.ObjectName = objectName2
            Me.Type = type2
            Me.Name = name2
            Me.Temporary = temporary2
            Me.Filled = filled2
            Me.Validated = validated2
            ' The caller's comment is only a fallback, used when the base found no line text, for
            ' instance with no document or a blank line.
            If Me.Comment = "" Then
                Me.Comment = comment2
            End If
        End Sub

#End Region


#Region "Properties"

        Public Property Type As String

        Public Property Name As String

        Public Property Temporary As Boolean

        Public Property Filled As Boolean

        Public Property Validated As Boolean


#End Region

    End Class
End Namespace
