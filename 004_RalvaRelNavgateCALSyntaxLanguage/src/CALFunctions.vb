Imports ActiproSoftware.Text
Imports RalvaRel.Navgate.Parsing.Navigate

''' <summary>
''' Translates offsets and positions between snapshot versions and moves the caret.
''' </summary>
Public NotInheritable Class CALFunctions

    ''' <summary>
    ''' The offset in toSnapshot of the text that sits at offset in fromSnapshot.
    ''' </summary>
    Public Shared Function NewOffset(ByVal fromSnapshot As ITextSnapshot, ByVal toSnapshot As ITextSnapshot, ByVal offset As Integer) As Integer
        Return New TextSnapshotOffset(fromSnapshot, offset).TranslateTo(toSnapshot, TextOffsetTrackingMode.Negative).Offset
    End Function

    ''' <summary>
    ''' The line/character position in toSnapshot of a position in fromSnapshot.
    ''' </summary>
    Public Shared Function NewPosition(ByVal fromSnapshot As ITextSnapshot, ByVal toSnapshot As ITextSnapshot, ByVal position As Position) As Position
        Dim offset As Integer = fromSnapshot.PositionToOffset(New TextPosition(position.Line, position.Character))
        Dim newTextPosition As TextPosition = toSnapshot.OffsetToPosition(NewOffset(fromSnapshot, toSnapshot, offset))
        Return New Position(newTextPosition.Line, newTextPosition.Character)
    End Function

    ''' <summary>
    ''' Puts the caret at the position and scrolls its line into the middle of the view.
    ''' </summary>
    Public Shared Sub GotoLocation(ByVal editor As CALSyntaxEditor, ByVal position As Position)
        editor.ActiveView.Selection.CaretPosition = New TextPosition(position.Line, position.Character)
        editor.ActiveView.Scroller.ScrollLineToVisibleMiddle()
        editor.Focus()
    End Sub

End Class
