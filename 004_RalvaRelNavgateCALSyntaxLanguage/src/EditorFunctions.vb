' Shared helpers that reach the CAL parse result stored on an editor document: GetParseData reads
' and casts it, GetParser takes its parser, and LineIndent measures a line's leading whitespace.
Imports ActiproSoftware.SyntaxEditor
Imports ActiproSoftware.Text
Imports ActiproSoftware.Text.Implementation
Imports ActiproSoftware.Text.Parsing
Imports RalvaRel.Navgate.Parsing.Compiler.Tokens
Imports RalvaRel.Navgate.CALSyntaxLanguage.Actipro
Imports RalvaRel.Navgate.Parsing
Imports RalvaRel.Navgate.Parsing.Parsing

''' <summary>
''' Editor functions that are common to a number of CAL Editor elements. 
''' </summary>
Public NotInheritable Class EditorFunctions

    Public Shared Function GetParser(snapshot As ITextSnapshot) As Parser
        Dim Parse As CALParseData = GetParseData(snapshot)
        ' When the document holds no parse data, the caller gets Nothing and must check for it.
        If Parse Is Nothing = False Then
            Return Parse.Parser
        End If
        Return Nothing
    End Function


    Public Shared Function GetParseData(snapshot As ITextSnapshot) As CALParseData
        Dim document As ActiproSoftware.Text.Implementation.EditorDocument = CType(snapshot.Document, EditorDocument)
        Dim parseData As IParseData = document.ParseData

        ' With reference types CType casts rather than converts: other parse data throws
        ' InvalidCastException, and Nothing stays Nothing.
        Return CType(parseData, CALParseData)

    End Function


    Public Shared Function LineIndent(line As ITextSnapshotLine) As Integer
        ' A line starting at offset 100 whose first non-whitespace character is at 104 gives an
        ' indent of 4.
        Return line.FirstNonWhitespaceCharacterOffset - line.StartOffset
    End Function

End Class
