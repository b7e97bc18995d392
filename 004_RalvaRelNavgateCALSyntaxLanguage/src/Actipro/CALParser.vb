#Region "Namespaces"

Imports ActiproSoftware.Text.Parsing
Imports ActiproSoftware.Text.Parsing.Implementation

#End Region

Namespace Actipro

''' <summary>
''' The parser service: each parse request of a C/AL document yields a CALParseData over the
''' requested snapshot.
''' </summary>
Friend NotInheritable Class CALParser
    Inherits ParserBase

    Public Sub New()
        MyBase.New(GetType(CALParser).Name)
    End Sub

    Public Overrides Function Parse(ByVal request As IParseRequest) As IParseData
        Dim document As CALEditorDocument = TryCast(request.Snapshot.Document, CALEditorDocument)
        If document Is Nothing OrElse document.Closed Then
            Return Nothing
        End If
        Return New CALParseData(document, request.Snapshot)
    End Function

End Class

End Namespace
