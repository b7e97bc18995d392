#Region "Namespaces"

Imports ActiproSoftware.Text
Imports ActiproSoftware.Text.Parsing
Imports ActiproSoftware.Text.Parsing.Implementation
Imports RalvaRel.Navgate.Parsing.Parsing

#End Region

Namespace Actipro

''' <summary>
''' A parser message as an editor parse error, tagged with the document and dock site it belongs to.
''' </summary>
Public NotInheritable Class CALParseError
    Inherits ParseError

    ''' <summary>
    ''' DocumentId and DockSiteId are copied from the message, so the error can be traced back to
    ''' its document and dock site after the parse data is gone; DocumentId is nullable because the
    ''' message's own value is.
    ''' </summary>
    Property DocumentId As Integer?
    Property DockSiteId As Integer
    Property Position As RalvaRel.Navgate.Parsing.Navigate.Position

    Sub New(ByVal message As CodeMessage, ByVal snapshot As ITextSnapshot)
        MyBase.New(ParseErrorLevel.Error, message.Description, TextRangeOf(message, snapshot))
        Me.DocumentId = message.DocumentId
        Me.DockSiteId = message.DockSiteId
        Me.Position = message.StartPosition
    End Sub

    ''' <summary>
    ''' Converts the message's line/character positions into offsets in the snapshot that was
    ''' parsed. A message without an end position gives an empty range at its start; for example, a
    ''' start of (2,4) with no end becomes a zero-length range at that offset.
    ''' </summary>
    Private Shared Function TextRangeOf(ByVal message As CodeMessage, ByVal snapshot As ITextSnapshot) As TextRange
        Dim startOffset As Integer = snapshot.PositionToOffset(New TextPosition(message.StartPosition.Line, message.StartPosition.Character))
        If message.EndPosition Is Nothing Then
            Return New TextRange(startOffset, startOffset)
        End If
        Return New TextRange(startOffset, snapshot.PositionToOffset(New TextPosition(message.EndPosition.Line, message.EndPosition.Character)))
    End Function

    Public Overrides Function ToString() As String
        Return String.Format("({0},{1}) {2}", Me.Position.Line + 1, Me.Position.Character + 1, Me.Description)
    End Function

End Class

End Namespace
