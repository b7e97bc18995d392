Imports RalvaRel.Navgate.Parsing.CALObject.Elements
Imports RalvaRel.Navgate.Parsing.CALObject.Sections
Imports RalvaRel.Navgate.Parsing.Compiler.SyntaxNodes
Imports RalvaRel.Navgate.Parsing.Compiler.Tokens
Imports RalvaRel.Navgate.Parsing.Events
Imports RalvaRel.Navgate.Parsing.ObjectTree
Imports RalvaRel.Navgate.Parsing.References
Imports RalvaRel.Navgate.Parsing.References.Entities

''' <summary>
''' Checking the code of the objects (object tree, syntax nodes, identifier binding, references)
''' through Parser.Parse. Procedures have a VAR block: after it Procedure reads the code whatever the
''' BEGIN line holds. The text has LF line breaks, as the editor hands it over and counts its offsets.
''' </summary>
Public Class CompilerTests

    ''' <summary>
    ''' Codeunit 50010, whose procedure Add uses FOR, IF/ELSE, WITH, REPEAT/CASE and calls on Cust,
    ''' a Record 50000 naming the table of ReaderTests.Table. Tests build faulty variants with
    ''' Replace and find places with OffsetOf, so the statements they name must stay here word for
    ''' word.
    ''' </summary>
    Private Const Codeunit As String =
"OBJECT Codeunit 50010 Counter
{

  {
  }
  CODE
  {
    i~m
      Total@1000 : Integer;
      Cust@1001 : Record 50000;

    Add@1(Amount@1000 : Integer);
    i~m
      Step@1001 : Integer;
    BEGIN
      Total := Total + Amount;
      FOR Step := 1 TO Amount DO
        IF Step MOD 2 = 0 THEN
          Total := Total - 1
        ELSE BEGIN
          Total := (Total + Step) * 2;
        END;
      WITH Cust DO
        Name := ""No."";
      REPEAT
        CASE Total OF
          1, 3..5: Total := 0;
          ELSE
            Cust.Name := Cust.""No."";
        END;
      UNTIL NOT (Total > 10);
      IF Cust.GET(Amount) THEN
        MESSAGE(Cust.Name);
      Total := ROUND(Total, 1);
      Cust.MODIFY;
      Cust.Check(Total);
    END;

    BEGIN
    END.
  }
}
"

    ''' <summary>
    ''' Every parse starts with a cleared reference cache and WaitForAnswer off, because a parse
    ''' whose request got a delayed answer leaves it True and, as the request test shows, then gives
    ''' no object tree.
    ''' </summary>
    Private Shared Function Parse(text As String) As RalvaRel.Navgate.Parsing.Parsing.Parser
        ReferenceBox.ClearCache()
        ReferenceManager.WaitForAnswer = False
        Return ParseHelper.Parse(text)
    End Function

    ''' <summary>
    ''' The message starts at the line and character of the offset in the text.
    ''' </summary>
    Private Shared Sub AssertAt(text As String, offset As Integer, message As RalvaRel.Navgate.Parsing.Parsing.CodeMessage)
        ' The expected line is the count of LF before the offset, from 0: an offset on the third
        ' line has two LFs before it, so Line is 2.
        Assert.Equal(text.Substring(0, offset).Count(Function(c) c = vbLf), message.StartPosition.Line)
        ' LastIndexOf searches backwards from the offset: for "ab" & vbLf & "cd" and offset 4 the
        ' LF is at 2, so the character is 4 - 2 - 1 = 1; with no LF before, it returns -1 and the
        ' character equals the offset.
        Assert.Equal(offset - text.LastIndexOf(vbLf, offset) - 1, message.StartPosition.Character)
    End Sub

    ''' <summary>
    ''' The first ordinal match wins, and a missing part gives -1; since most texts put the table
    ''' first, a part looked up in the codeunit must not also occur in ReaderTests.Table.
    ''' </summary>
    Private Shared Function OffsetOf(text As String, part As String) As Integer
        Return text.IndexOf(part, StringComparison.Ordinal)
    End Function

    <Fact>
    Public Sub WellFormedObjectsGiveNoMessage()
        ' The codeunit's Record 50000 resolves to the table read from the same text, so nothing is
        ' reported and the tree has one top node for each object.
        Dim parser = Parse(ReaderTests.Table & Codeunit)

        Assert.Empty(parser.CodeMessages.Messages)
        Assert.Equal(2, parser.ObjectTree.Children.Count)
    End Sub

    <Theory>
    <InlineData("Total := Total + Amount;", "Total := Totl + Amount;", "Totl")>
    <InlineData("MESSAGE(Cust.Name)", "MESSAGE(Cust.Nme)", "Nme")>
    Public Sub UnknownNameGivesMessageAtIt(statement As String, faulty As String, name As String)
        Dim text = ReaderTests.Table & Codeunit.Replace(statement, faulty)
        Dim parser = Parse(text)

        Dim message = Assert.Single(parser.CodeMessages.Messages)
        AssertAt(text, OffsetOf(text, name), message)
        Assert.Equal($"Unknown identifier '{name}'.", message.Description)
    End Sub

    <Fact>
    Public Sub SystemAndRecordFunctionsBindToTheirRecord()
        Dim text = ReaderTests.Table & Codeunit
        Dim parser = Parse(text)

        For Each name In {"MESSAGE", "ROUND", "GET", "MODIFY"}
            Assert.Equal(EntityType.SystemFunction, parser.GetIdentifierEntity(OffsetOf(text, name)).EntityType)
        Next
        ' A record function carries the record it is called on, whose value names the table.
        Dim record = parser.GetIdentifierToken(OffsetOf(text, "GET")).Identity.Instance.Entity.ReturnValue
        Assert.Equal(RalvaRel.Navgate.Parsing.CALObject.ValueType.Record, record.ValueType)
        Assert.Equal(50000, record.ObjectNo)
        ' Where the table is not known, neither are its fields: the member is not reported.
        Dim unknown = Parse(Codeunit.Replace("Record 50000", "Record 50999").Replace("Cust.Name", "Cust.Nme"))
        ' This text has no table in front and uses Record 50999; only messages naming Nme are
        ' ruled out, not ones about the unknown table.
        Assert.DoesNotContain(unknown.CodeMessages.Messages, Function(m) m.Description.Contains("Nme"))
    End Sub

    <Fact>
    Public Sub UseOfVariableResolvesToItsEntityAndObject()
        Dim text = ReaderTests.Table & Codeunit
        Dim parser = Parse(text)
        ' "Total := " is nine characters long, so adding 9 puts the offset on the second Total,
        ' the one read on the right of the assignment.
        Dim offset = OffsetOf(text, "Total := Total + Amount") + 9

        Dim entity = Assert.IsType(Of EntityVariable)(parser.GetIdentifierEntity(offset))
        ' Objs(1) is the codeunit because the table comes first in the text, and Total is its
        ' first global.
        Assert.Same(parser.Objs(1).Variables(0), entity.Variable)
        Assert.Same(parser.Objs(1), parser.ObjAtOffset(offset))
        Assert.Same(parser.Objs(1).Procedures(0), Assert.Single(parser.ActivePropertyContainers(offset, offset)))
        Dim node = Assert.IsType(Of ObjectNodeProcedure)(parser.ObjectTree.FindDescendantNode(offset))
        Assert.Equal("Total", node.Procedure.CompileUnit.TokenAtOffset(offset).Text)
        ' Inside WITH Cust DO the bare Name binds to the field of table 50000.
        Dim field = parser.GetIdentifierEntity(OffsetOf(text, "Name := ""No."""))
        Assert.Equal(EntityType.Field, field.EntityType)
        Assert.Equal("Name", field.Name)
    End Sub

    ''' <summary>
    ''' Parameter info replays the caret's line: on the first code line of a body it finds the call
    ''' and the commas before the caret; a line outside the body leaves no line node behind.
    ''' </summary>
    <Fact>
    Public Sub AnalyzeLineOnFirstCodeLineFindsTheCall()
        Dim line = "      Cust.Check(Total,Amount);"
        Dim text = ReaderTests.Table & Codeunit.Replace("      Total := Total + Amount;", line)
        Dim offset = OffsetOf(text, "Amount);")
        Dim node = DirectCast(Parse(text).ObjectTree.FindDescendantNode(offset), ObjectNodeProcedure)
        Dim unit = node.Procedure.CompileUnit

        ' AnalyzeLine gets the line's text and the offset where it starts in the whole text, so
        ' its tokens' offsets compare directly with the caret.
        unit.AnalyzeLine(line, OffsetOf(text, line))
        Dim functionCall = unit.SyntaxNodeLine.GetNodeBeforeOffset(NodeType.FunctionCall, offset)
        Assert.Equal("Check", functionCall.Tokens(0).Identity.Entity.Name)
        Assert.Equal(1, functionCall.Tokens.Where(Function(t) t.Id = TokenId.Comma AndAlso t.StartOffset < offset).Count())
        unit.AnalyzeLine("    Add@1(Amount@1000 : Integer);", OffsetOf(text, "    Add@1"))
        Assert.Null(unit.SyntaxNodeLine)
    End Sub

    <Fact>
    Public Sub SelectionGivesTheInnermostContainersItTouches()
        Dim text = ReaderTests.Table & Codeunit
        Dim parser = Parse(text)
        Dim fields = DirectCast(parser.Objs(0), ISectionContainer).GetSectionBySectionType(SectionType.Fields).Elements
        Dim name = OffsetOf(text, "Name                ;")

        ' From field 2's name to its Description the selection stays inside field 2, so that field
        ' is the only container.
        Assert.Same(fields(1), Assert.Single(parser.ActivePropertyContainers(name, OffsetOf(text, "Full name"))))
        Assert.Equal(fields, parser.ActivePropertyContainers(OffsetOf(text, "No.                 ;"), name))
    End Sub

    <Fact>
    Public Sub TableRelationsToMissingTablesAndFieldsGiveMessagesAtThem()
        Dim related = """Customer Ext""" & ChrW(17)
        ' The second table is a copy renamed 50001 Customer Place: field 1 relates to a table that
        ' does not exist, field 2 to a missing field of Customer Ext, and a new field 3 has a
        ' condition on Nocond and a FIELD filter from Nofrom.
        Dim text = ReaderTests.Table & ReaderTests.Table.Replace("50000 Customer Ext", "50001 Customer Place").
            Replace("CaptionML=ENU=No. }", "TableRelation=Nowhere }").
            Replace("CaptionML=ENU=Name;", "TableRelation=" & related & "Nofield;").
            Replace("Description=Full name }", "Description=Full name }" & vbLf & "    { 3   ;   ;Customer No.        ;Code20        ;TableRelation=vy (Nocond=CONST(1)) " & related & "No. hwzmz(Name=FIELD(Nofrom)) }")
        Dim parser = Parse(text)

        ' A condition's field and a FIELD filter's value are fields of the table that holds the relation.
        Assert.Equal({"Nowhere", "Nofield", "", ""}, parser.CodeMessages.Messages.Select(Function(m) m.Description))
        AssertAt(text, OffsetOf(text, "Nowhere"), parser.CodeMessages.Messages(0))
        AssertAt(text, OffsetOf(text, "Nofield"), parser.CodeMessages.Messages(1))
        AssertAt(text, OffsetOf(text, "Nocond"), parser.CodeMessages.Messages(2))
        AssertAt(text, OffsetOf(text, "Nofrom"), parser.CodeMessages.Messages(3))
    End Sub

    ''' <summary>
    ''' An element of an array of records is a record of the same table; a data item takes its filter
    ''' table from the data item above it, past elements of other kinds.
    ''' </summary>
    <Fact>
    Public Sub ArrayElementAndDataItemKeepTheirTables()
        ' A Record value for table 50000 with FillLength 1 is given one dimension of 2 and then
        ' stripped of it.
        Dim records As New RalvaRel.Navgate.Parsing.CALObject.Value(RalvaRel.Navgate.Parsing.CALObject.ObjectType.Table, 50000) With {.FillLength = 1}
        records.AddDimensions("2")
        Dim element = records.RemoveDimension()
        Assert.Equal({50000, 1}, {element.ObjectNo, element.FillLength})

        Dim fields = DirectCast(Parse(ReaderTests.Table).Objs(0).GetSectionBySectionType(SectionType.Fields), IElementContainer)
        Dim child As New RalvaRel.Navgate.Parsing.TableElement(fields) With {.Indent = 1}
        ' The TableNo 18 element goes to index 0 and the indented child to the end, so fields 1
        ' and 2 stand between them and FilterTableNo must pass over both to return 18.
        fields.Elements.Insert(0, New RalvaRel.Navgate.Parsing.TableElement(fields) With {.TableNo = 18})
        fields.Elements.Add(child)
        Assert.Equal(18, child.FilterTableNo())
    End Sub

    <Theory>
    <InlineData("FOR Step := 1 TO Amount DO", "FOR Step := 1 Amount DO", "Amount", Nothing)>
    <InlineData("FOR Step := 1 TO Amount DO", "FOR Step := 1 TO Amount", "IF", Nothing)>
    <InlineData("FOR Step := 1 TO Amount DO", "FOR Step := 1 TO Amount;", ";", Nothing)>
    <InlineData("FOR Step := 1 TO Amount DO", "FOREACH Step IN Amount;", ";", Nothing)>
    <InlineData("WITH Cust DO", "WITH Cust", ";", "Expected DO.")>
    <InlineData("= 0 THEN", "= 0", "Total", "Expected THEN.")>
    Public Sub StatementErrorGivesItsMessage(statement As String, faulty As String, at As String, description As String)
        Dim text = ReaderTests.Table & Codeunit.Replace(statement, faulty)
        Dim parser = Parse(text)

        ' VB string equality treats Nothing as an empty string, so the cases without a description
        ' pick the first message whose description is empty or missing.
        Dim message = parser.CodeMessages.Messages.First(Function(m) m.Description = description)
        ' The search starts one character past the faulty text: with THEN removed, the first Total
        ' after "= 0" is the one in "Total := Total - 1" on the next line.
        AssertAt(text, text.IndexOf(at, OffsetOf(text, faulty) + 1, StringComparison.Ordinal), message)
    End Sub

    <Fact>
    Public Sub ObjectsNotInTextAreAskedForAndBindOnceAnswered()
        Dim text = Codeunit.Replace("Record 50000", "Record 50100")
        Dim requests As New List(Of InfoRequestEventArgs)
        Dim answers As New Dictionary(Of InfoRequestType, Object)
        ' Every request is recorded, but only object text and numbers of typed-in names are
        ' answered: from answers when one is there, otherwise marked as delayed.
        Dim handler As ParseEvents.InfoRequestEventHandler =
            Sub(sender, e)
                requests.Add(e)
                If e.InfoRequestType <> InfoRequestType.CALCode AndAlso e.InfoRequestType <> InfoRequestType.ObjectNoOfInputName Then Return
                If answers.ContainsKey(e.InfoRequestType) Then e.Info = answers(e.InfoRequestType) Else e.DelayedAnswer = True
            End Sub
        AddHandler ParseEvents.InfoRequest, handler
        Try
            Dim waiting = Parse(text)
            Assert.True(ReferenceManager.WaitForAnswer)
            Assert.Null(waiting.ObjectTree)
            Dim request = requests.Single(Function(r) r.InfoRequestType = InfoRequestType.CALCode)
            Assert.Equal(50100, request.ObjectNo)

            ' The answer is the shared table renumbered 50100, so its field Name keeps Id 2.
            answers(InfoRequestType.CALCode) = ReaderTests.Table.Replace("50000", "50100")
            Dim parser = Parse(text)
            Assert.Empty(parser.CodeMessages.Messages)
            Dim field = parser.GetIdentifierEntity(OffsetOf(text, "Name := ""No."""))
            Assert.Equal(EntityType.Field, field.EntityType)
            Assert.Equal(50100, field.ObjectNo)
            Assert.Equal(2, field.Id)

            ' A table name typed into the editor is asked for the same way.
            Assert.Equal(0, ReferenceManager.ObjectNoOfInputName(RalvaRel.Navgate.Parsing.CALObject.ObjectType.Table, "Cust"))
            ' With no answer yet, the call above returned 0 and set WaitForAnswer; once answers
            ' holds a number, the same call returns it.
            Assert.True(ReferenceManager.WaitForAnswer)
            answers(InfoRequestType.ObjectNoOfInputName) = 50100
            Assert.Equal(50100, ReferenceManager.ObjectNoOfInputName(RalvaRel.Navgate.Parsing.CALObject.ObjectType.Table, "Cust"))
        Finally
            ' ParseEvents.InfoRequest is shared, so the handler is removed even when an assert
            ' fails; otherwise later tests would get delayed answers.
            RemoveHandler ParseEvents.InfoRequest, handler
        End Try
    End Sub

    <Fact>
    Public Sub KeysAndFieldNumbersOfAReadTableAnswerAfterTheCacheIsCleared()
        Parse(ReaderTests.Table)
        ReferenceBox.ClearCache()

        ' The codeunit's record loads the table from the tables kept through the clear.
        Dim parser = ParseHelper.Parse(Codeunit)

        ' Table 50000 still gives its one key, No., and its field Name still has Id 2.
        Assert.Equal("No.", Assert.Single(ReferenceManager.GetKeys(50000).Keys).Name)
        Assert.Equal(2, parser.GetIdentifierEntity(OffsetOf(Codeunit, "Name := ""No.""")).Id)
    End Sub

End Class
