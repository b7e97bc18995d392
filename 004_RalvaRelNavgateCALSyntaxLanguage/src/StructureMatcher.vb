Imports ActiproSoftware.Text.Analysis
Imports ActiproSoftware.Text.Analysis.Implementation
Imports ActiproSoftware.Text
Imports ActiproSoftware.Windows

Imports RalvaRel.Navgate.Parsing
Imports RalvaRel.Navgate.Parsing.Identification
Imports RalvaRel.Navgate.Parsing.References
Imports RalvaRel.Navgate.Parsing.Compiler
Imports RalvaRel.Navgate.Parsing.Compiler.Tokens
Imports RalvaRel.Navgate.Parsing.CALObject

''' <summary>
''' Contains a set of algorithms that are used to match syntax structures.
''' </summary>
Public NotInheritable Class StructureMatcher

   ''' <summary>
   ''' Matches structures at a specific location in the snapshot.
   ''' </summary>
   ''' <param name="snapshotOffset">The snapshot offset.</param>
   ''' <returns>The result of the match, or <see langword="null" /> if no match was found.</returns>
   Public Shared Function Match(ByVal snapshotOffset As TextSnapshotOffset) As IStructureMatchResultSet

      ' Any exception during matching is swallowed and reported as Nothing, so the editor shows
      ' no highlight instead of failing.
      Try
         Return MatchCALStructure(snapshotOffset)
      Catch ex As Exception
      End Try
      Return Nothing
   End Function

   ''' <summary>
   ''' Matches structures found in C/AL code.
   ''' </summary>
   ''' <param name="snapshotOffset">The snapshot offset.</param>
   ''' <returns>The result of the match, or <see langword="null" /> if no match was found.</returns>
   Private Shared Function MatchCALStructure(ByVal snapshotOffset As TextSnapshotOffset) As IStructureMatchResultSet
      ' A second catch layer: a failure in MatchStructure ends here as Nothing before it
      ' reaches Match.
      Try
         Return MatchStructure(snapshotOffset)
      Catch ex As Exception
      End Try
      Return Nothing
   End Function

   ''' <summary>
   ''' Matches structures at the specified location.
   ''' </summary>
   ''' <param name="snapshotOffset">The snapshot offset.</param>
   ''' <returns>The result of the match, or <see langword="null" /> if no match was found.</returns>
   Private Shared Function MatchStructure(ByVal snapshotOffset As TextSnapshotOffset) As IStructureMatchResultSet
      Dim snapshot As ITextSnapshot = snapshotOffset.Snapshot
      Dim index As Integer = snapshotOffset.Offset

      Dim methodSection As Procedure = Nothing

      ' Determine if we're in a method
      ' =====================================================================================
      Dim parser As RalvaRel.Navgate.Parsing.Parsing.Parser = EditorFunctions.GetParser(snapshotOffset.Snapshot)
      ' Without a parser for this snapshot there is no token data to match against.
      If parser Is Nothing Then
         Return Nothing
      End If
      ' Matching is limited to code inside a procedure, so an offset outside any procedure
      ' yields no match.
      methodSection = GetProcedure.ProcedureAt(snapshot, index)
      If methodSection IsNot Nothing Then
         Dim results As StructureMatchResultCollection = HandleModuleMatch(methodSection, snapshot, index)
         If results Is Nothing Then Return Nothing
         Return New StructureMatchResultSet(results)
      Else
         Return Nothing
      End If


   End Function

   ''' <summary>
   ''' Handles a module match for CAL types.
   ''' </summary>
   ''' <param name="method">The Procedure section.</param>
   ''' <param name="snapshot">The snapshot.</param>
   ''' <param name="index">The index.</param>
   ''' <returns>The result of the match, or <see langword="null" /> if no match was found.</returns>
   Private Shared Function HandleModuleMatch(ByVal method As RalvaRel.Navgate.Parsing.CALObject.Procedure, ByVal snapshot As ITextSnapshot, ByVal index As Integer) As StructureMatchResultCollection

      ' Try to determine the cursor scope
      ' =====================================================================================
      If method.CompileUnit Is Nothing Then
         ' A procedure with no compile unit has no tokens to look up, so nothing is matched.
         Return Nothing
      End If
      Dim moduleSection As Compiler.CompileUnit = method.CompileUnit
      Return WalkModuleMatch(moduleSection, snapshot, index)
   End Function


   ''' <summary>
   ''' Collects every variable token whose OriginalIdentity is the same object as entity. The
   ''' comparison is by reference, so tokens resolved to distinct but equal entities are left
   ''' out.
   ''' </summary>
   Private Shared Sub WalkVariableDeclarations(ByVal snapshot As ITextSnapshot, ByRef vars As Collections.ObjectModel.Collection(Of IToken), ByVal entity As RalvaRel.Navgate.Parsing.References.Entities.IEntity)
      If entity Is Nothing Then Return
      Dim parser As RalvaRel.Navgate.Parsing.Parsing.Parser = EditorFunctions.GetParser(snapshot)
      If parser Is Nothing Then Return


      For Each token As IToken In parser.IdentificationTokens
         If token.Identity IsNot Nothing AndAlso token.Identity.Entity Is entity Then
            vars.Add(token)
         End If
      Next

   End Sub

   ''' <summary>
   ''' Handles a module match for C/AL types.
   ''' </summary>
   ''' <param name="parent">The compile unit of the module.</param>
   ''' <param name="snapshot">The snapshot.</param>
   ''' <param name="index">The index.</param>
   ''' <returns>The result of the match, or <see langword="null" /> if no match was found.</returns>
   Private Shared Function WalkModuleMatch(ByVal parent As RalvaRel.Navgate.Parsing.Compiler.CompileUnit, ByVal snapshot As ITextSnapshot, ByVal index As Integer) As StructureMatchResultCollection


      ' Try to determine the cursor scope
      ' =====================================================================================
      Dim results As New StructureMatchResultCollection()
      Dim parser As RalvaRel.Navgate.Parsing.Parsing.Parser = EditorFunctions.GetParser(snapshot)
      ' An empty collection is returned here, not Nothing, unlike the callers above, which
      ' return Nothing when they find no match.
      If parser Is Nothing Then Return results

      Dim locationToken As IToken = parent.TokenAtOffset(EditorFunctions.GetParseData(snapshot).OldOffset(snapshot, index))
      If locationToken Is Nothing Then
         Return New StructureMatchResultCollection()
      End If

      WalkPossibleVariableDeclarationTokens(snapshot, parser, index, results, locationToken)

      Return results
   End Function

   Private Shared Sub WalkPossibleVariableDeclarationTokens(ByVal snapshot As ITextSnapshot, ByVal parser As RalvaRel.Navgate.Parsing.Parsing.Parser, ByVal index As Integer, ByVal results As StructureMatchResultCollection, ByVal locationToken As IToken)
      Dim start As IToken = Nothing


      ' Candidate spans gather here and reach results only once this collection holds more than
      ' one.
      Dim innerResults As New StructureMatchResultCollection()

      start = locationToken

      ' A token with no resolved identity has nothing to match, so it produces no highlight.
      Dim entity As RalvaRel.Navgate.Parsing.References.Entities.IEntity = If(locationToken.Identity Is Nothing, Nothing, locationToken.Identity.Entity)

      If entity Is Nothing Then
         Return
      End If


      ' start2 stays Nothing, so AddSpanToCollection compares tokens only against start.
      Dim start2 As IToken = Nothing


      Dim startingPlaceholderIdentifiers As New System.Collections.ObjectModel.Collection(Of IToken)

      WalkVariableDeclarations(snapshot, startingPlaceholderIdentifiers, entity)

      For Each token As IToken In startingPlaceholderIdentifiers


         ' Only collected tokens whose text equals the cursor token's text are passed on, and
         ' Nothing entries are skipped.
         If Not token Is Nothing AndAlso TextEquals(token, start) Then
            AddSpanToCollection(results, innerResults, snapshot, token, start, start2, Definitions.HighlightingStyleTypes.Reference)
         End If

      Next
   End Sub

   ''' <summary>
   ''' Adds a span to the collection.
   ''' </summary>
   ''' <param name="outerResults">The collection to add to.</param>
   ''' <param name="innerResults">The possible collection to add to.</param>
   ''' <param name="snapshot">The snapshot.</param>
   ''' <param name="token">The token.</param>
   ''' <param name="start">The start token of the match.</param>
   ''' <param name="start2">The start2 token of the match.</param>
   ''' <param name="spanType">The span type to apply.</param>
   Private Shared Sub AddSpanToCollection(ByVal outerResults As StructureMatchResultCollection, ByVal innerResults As StructureMatchResultCollection, ByVal snapshot As ITextSnapshot, ByVal token As IToken, ByVal start As IToken, ByVal start2 As IToken, ByVal spanType As String)
      ' start2 is checked before start, and a match on either adds a span with the same style.
      If Not start2 Is Nothing AndAlso Not token Is Nothing AndAlso TextEquals(token, start2) Then
         ' Token offsets belong to the parsed snapshot, so the span is made on it; the editor
         ' tracks it into the current one.
         innerResults.Add(New StructureSpan(New TextSnapshotRange(EditorFunctions.GetParseData(snapshot).Snapshot, token.StartOffset, token.EndOffset), spanType) With {.IsSource = token.StartOffset = start2.StartOffset})
      ElseIf Not start Is Nothing AndAlso Not token Is Nothing AndAlso TextEquals(token, start) Then
         innerResults.Add(New StructureSpan(New TextSnapshotRange(EditorFunctions.GetParseData(snapshot).Snapshot, token.StartOffset, token.EndOffset), spanType) With {.IsSource = token.StartOffset = start.StartOffset})
      End If
      ' A single span gives nothing to pair with, so results receive spans only once
      ' innerResults holds two or more, and then each span that they do not hold yet.
      If innerResults.Count > 1 Then
         For i As Integer = outerResults.Count To innerResults.Count - 1
            outerResults.Add(innerResults(i))
         Next
      End If


   End Sub

   ''' <summary>
   ''' C/AL names are case-insensitive, so two tokens name the same thing when their texts match
   ''' ignoring case.
   ''' </summary>
   Private Shared Function TextEquals(ByVal a As IToken, ByVal b As IToken) As Boolean
      Return String.Equals(a.Text, b.Text, StringComparison.OrdinalIgnoreCase)
   End Function
End Class
