' Maps the parsed language's reserved words to token identifiers, ignoring letter case. Until
' Initialize runs, the shared table is empty, so every lookup reports no keyword. IsKeyWord tests
' membership, and TokenIdOfKeyword returns the identifier, so callers check the first before
' calling the second.
Imports RalvaRel.Navgate.Parsing.Compiler.Tokens

Namespace Compiler

    Public NotInheritable Class Keywords


        ''' <summary>
        ''' OrdinalIgnoreCase makes "begin", "BEGIN" and "Begin" hit the same entry.
        ''' </summary>
        Public Shared ReadOnly KeywordTokens As Dictionary(Of String, TokenId) = New Dictionary(Of String, TokenId)(StringComparer.OrdinalIgnoreCase)

        Private Shared _initialized As Boolean

        Public Shared Sub Initialize()
            ' Without this guard a second call would re-add existing keys, and Dictionary.Add
            ' throws ArgumentException on a duplicate key.
            If _initialized Then Return
            KeywordTokens.Add(("And"), TokenId.And)
            KeywordTokens.Add(("Function"), TokenId.Function)
            KeywordTokens.Add(("Begin"), TokenId.Begin)
            KeywordTokens.Add(("Break"), TokenId.Break)
            KeywordTokens.Add(("Case"), TokenId.Case)
            ' The spelling and the token name differ here, so "Var" yields TokenId.Variable.
            KeywordTokens.Add(("Var"), TokenId.Variable)
            KeywordTokens.Add(("Do"), TokenId.Do)
            KeywordTokens.Add(("DownTo"), TokenId.DownTo)
            KeywordTokens.Add(("Else"), TokenId.Else)
            KeywordTokens.Add(("End"), TokenId.End)
            ' "String" yields the general DataType token rather than a token of its own.
            KeywordTokens.Add(("String"), TokenId.DataType)
            KeywordTokens.Add(("False"), TokenId.False)
            KeywordTokens.Add(("For"), TokenId.For)
            KeywordTokens.Add(("ForEach"), TokenId.ForEach)
            KeywordTokens.Add(("If"), TokenId.If)
            KeywordTokens.Add(("Mod"), TokenId.Mod)
            KeywordTokens.Add(("Not"), TokenId.Not)
            KeywordTokens.Add(("Of"), TokenId.Of)
            KeywordTokens.Add(("Or"), TokenId.Or)
            KeywordTokens.Add(("Repeat"), TokenId.Repeat)
            KeywordTokens.Add(("To"), TokenId.To)
            KeywordTokens.Add(("Then"), TokenId.Then)
            KeywordTokens.Add(("Until"), TokenId.Until)
            KeywordTokens.Add(("With"), TokenId.With)
            KeywordTokens.Add(("While"), TokenId.While)
            KeywordTokens.Add(("Xor"), TokenId.Xor)
            KeywordTokens.Add(("Div"), TokenId.Div)
            KeywordTokens.Add(("In"), TokenId.In)
            KeywordTokens.Add(("True"), TokenId.True)
            KeywordTokens.Add(("Exit"), TokenId.Exit)
            _initialized = True
        End Sub

        Public Shared Function IsKeyWord(ByVal textString As String) As Boolean
            Return KeywordTokens.ContainsKey(textString)
        End Function


        Public Shared Function TokenIdOfKeyword(ByVal textString As String) As TokenId
            ' The indexer throws KeyNotFoundException for a word that is not in the table, so call
            ' IsKeyWord first.
            Return KeywordTokens(textString)
        End Function


    End Class

End Namespace
