Imports RalvaRel.Navgate.Parsing.CALObject
Imports RalvaRel.Navgate.Parsing.CALObject.Elements
Imports RalvaRel.Navgate.Parsing.CALObject.Properties
Imports RalvaRel.Navgate.Parsing.CALObject.Sections
Imports RalvaRel.Navgate.Parsing.CALObject.Variables

''' <summary>
''' Reading C/AL object text into objects (Conversion.CALCodeToObj) through Parser.Parse. The text
''' is in the program's own vocabulary: section keys as SectionType holds them, VAR as Procedure reads
''' it, procedure headers as the program writes them.
''' </summary>
Public Class ReaderTests

    ''' <summary>
    ''' The other test classes share this text and change it with Replace on exact substrings such
    ''' as "CaptionML=ENU=No. }" and "50000 Customer Ext". Line numbers asserted in these tests
    ''' count from 0 in this text, so adding or removing a line shifts them.
    ''' </summary>
    Friend Const Table As String =
"OBJECT Table 50000 Customer Ext
{
  OBJECT-PROPERTIES
  {
    Date=15.12.26;
    Time=12:00:00;
    Modified=Yes;
    VersionList=EXT1.00;
  }

  {
    CaptionML=ENU=Customer;
    OnInsert=
               Counter := 1;
             END;

  }
  yVZS[L
  {
    { 1   ;   ;No.                 ;Code20        ;CaptionML=ENU=No. }
    { 2   ;   ;Name                ;Text50        ;CaptionML=ENU=Name;
                                                   Description=Full name }
  }
  tZFL
  {
    {    ;No.                                     ;Clustered=Yes }
  }
  CODE
  {
    i~m
      Counter@1000 : Integer;

    Check@1(Value@1000 : Integer) : Boolean;
    i~m
      Limit@1001 : Integer;
    BEGIN
      Limit := 10;
      EXIT(Value > Limit);
    END;

    BEGIN
    {
      Customer extension.
    }
    END.
  }
}
"

    <Fact>
    Public Sub TableReadsIntoOneObjWithItsParts()
        Dim parser = ParseHelper.Parse(Table)

        ' The code checks find nothing to report on the ranges read.
        Assert.Empty(parser.CodeMessages.Messages)
        Dim obj As Obj = Assert.Single(parser.Objs)
        Assert.Equal(ObjectType.Table, obj.ObjectType)
        Assert.Equal(50000, obj.ObjectNo)
        Assert.Equal("Customer Ext", obj.Name)
        Assert.Equal(#12/15/2026#, obj.ObjectDate)
        Assert.True(obj.Modified)
        Assert.Equal("EXT1.00", obj.VersionList)
        ' The documentation is the text in braces inside the closing BEGIN..END. block.
        Assert.Equal("Customer extension.", obj.Documentation)

        Dim properties = DirectCast(obj, IPropertyContainer).Properties
        ' The object's properties are the caption and the OnInsert trigger, in text order.
        Assert.Equal(2, properties.Count)
        Dim caption = Assert.IsType(Of PropertyCaption)(properties(0))
        Assert.Equal("Customer", Assert.Single(caption.Captions.Items).Value)
        Dim trigger = Assert.IsType(Of PropertyProcedure)(properties(1))
        Assert.Equal(13, trigger.Procedure.CodeRange.StartLocation.Position.Line)
        Assert.Equal(14, trigger.Procedure.CodeRange.EndLocation.Position.Line)

        Dim fields = DirectCast(obj.GetSectionBySectionType(SectionType.Fields), IElementContainer).Elements
        Assert.Equal({1, 2}, fields.Select(Function(f) f.Id))
        Assert.Equal({"No.", "Name"}, fields.Select(Function(f) f.Name))
        ' A property is looked up by the id that the specification gives its key.
        Assert.Equal("Full name", DirectCast(fields(1), ElementBase).GetPropertyValue(PropertyType.GetByKey("Description").Id))
        Dim key = Assert.Single(DirectCast(obj.GetSectionBySectionType(SectionType.Keys), IElementContainer).Elements)
        Assert.Equal("No.", key.Name)
        Assert.True(PropertyFunctions.PropertyYes(key, PropertyType.GetByKey("Clustered").Id))

        Dim counter = Assert.Single(obj.Variables)
        Assert.Equal("Counter", counter.Name)
        Assert.Equal(1000, counter.Id)
        ' Counter@1000 splits into the name and the id, and Integer sets the value type.
        Assert.Equal(ValueType.Integer, counter.Value.ValueType)

        Dim check = Assert.Single(obj.Procedures)
        Assert.Equal("Check", check.Name)
        Assert.Equal(1, check.Id)
        Assert.Equal({"Value", "Limit"}, check.Variables.Select(Function(v) v.Name))
        ' The header's parameter comes before the local from the block below it.
        Assert.Equal(New VariableType() {VariableType.Parameter, VariableType.LocalVariable}, check.Variables.Select(Function(v) v.VariableType).ToArray())
        Assert.Equal(36, check.CodeRange.StartLocation.Position.Line)
        Assert.Equal(38, check.CodeRange.EndLocation.Position.Line)
    End Sub

    <Fact>
    Public Sub TwoObjectsReadIntoTwo()
        ' With the line breaks of an export file.
        Dim parser = ParseHelper.Parse((Table & "OBJECT Codeunit 50001 Customer Tools
{

  {
  }
  CODE
  {
    BEGIN
    END.
  }
}
").Replace(vbLf, vbCrLf))

        ' Objects come back in the order of the text.
        Assert.Equal({"Customer Ext", "Customer Tools"}, parser.Objs.Select(Function(o) o.Name))
        Assert.Equal(ObjectType.GetByKey("Codeunit").Id, parser.Objs(1).ObjectType)
        Assert.Equal(47, DirectCast(parser.Objs(1), IPropertyContainer).Range.StartLocation.Position.Line)
    End Sub

    <Fact>
    Public Sub DeclarationsReadTheirTypesAndProcedureHeaders()
        Dim parser = ParseHelper.Parse("OBJECT Codeunit 50003 Declarations
{
  OBJECT-PROPERTIES
  {
  }

  {
  }
  CODE
  {
    i~m
      Cust@1000 : Record 18;
      ""Customer Name""@1001 : Text[30];
      Status@1002 : 'Open,Released';
      Greeting@1003 : TextConst 'ENU=Hello;DEU=Hallo';
      Totals@1004 : ARRAY [2,3] OF Decimal;

    dHandlerFunctions(MsgHandler)]
    Check@1(VAR Rec@1000 : Record 18;Amount@1001 : Decimal) Result@1002 : Boolean;
    i~m
      Limit@1003 : Integer;
    BEGIN
      EXIT(Amount > Limit);
    END;

    BEGIN
    END.
  }
}
")

        Dim obj = Assert.Single(parser.Objs)
        Dim globals = obj.Variables
        ' Quoted names are read without their quotes, and the ids follow declaration order from
        ' 1000.
        Assert.Equal({"Cust", "Customer Name", "Status", "Greeting", "Totals"}, globals.Select(Function(v) v.Name))
        Assert.Equal({1000, 1001, 1002, 1003, 1004}, globals.Select(Function(v) v.Id))
        Assert.Equal(ValueType.Record, globals(0).Value.ValueType)
        Assert.Equal(18, globals(0).Value.ObjectNo)
        Assert.Equal(ValueType.Text, globals(1).Value.ValueType)
        Assert.Equal(30, globals(1).Value.Length)
        Assert.Equal(ValueType.Option, globals(2).Value.ValueType)
        ' An option type's members come from splitting the quoted text at commas, and a TextConst
        ' gives one caption for each language.
        Assert.Equal({"Open", "Released"}, globals(2).Options)
        Assert.Equal({"Hello", "Hallo"}, globals(3).Captions.Items.Select(Function(c) c.Value))
        Assert.Equal(ValueType.Decimal, globals(4).Value.ValueType)
        ' ARRAY [2,3] keeps both dimensions in order, with Decimal as the element type.
        Assert.Equal({2, 3}, globals(4).Value.Dimensions)

        Dim check = Assert.Single(obj.Procedures)
        Assert.Equal("Check", check.Name)
        ' The line above the header becomes the procedure's single property: HandlerFunctions,
        ' with the text MsgHandler.
        Dim attribute = Assert.Single(DirectCast(check, IPropertyContainer).Properties)
        Assert.Equal(PropertyType.HandlerFunctions, attribute.PropertyId)
        Assert.Equal("MsgHandler", attribute.Text)
        ' VAR Rec is read as a parameter like Amount, and the named return value Result is not
        ' among the variables.
        Assert.Equal({"Rec", "Amount", "Limit"}, check.Variables.Select(Function(v) v.Name))
        Assert.Equal(18, check.Variables(0).Value.ObjectNo)
        Assert.Equal(ValueType.Decimal, check.Variables(1).Value.ValueType)
        Assert.Equal(VariableType.LocalVariable, check.Variables(2).VariableType)
        Assert.Equal(22, check.CodeRange.StartLocation.Position.Line)
    End Sub

    <Fact>
    Public Sub PropertyValuesReadFiltersAndSections()
        Dim parser = ParseHelper.Parse("OBJECT Table 50004 Ledger
{
  OBJECT-PROPERTIES
  {
  }

  {
  }
  yVZS[L
  {
    { 1   ;   ;Customer No.        ;Code20        ;TableRelation=Customer hwzmz(Blocked=CONST(No),
                                                                              Name=FIELD(Name)) }
  }
}
OBJECT Page 50005 Ledger Card
{
  OBJECT-PROPERTIES
  {
  }

  {
    Sections=~\KVPQL
    {
      { 1       ;CaptionML=ENU=Post }
      { 2       ;CaptionML=ENU=Print }
    }
    CaptionML=ENU=Ledger;
  }
}
")

        Assert.Equal(2, parser.Objs.Count)
        Dim field = DirectCast(parser.Objs(0).GetSectionBySectionType(SectionType.Fields), IElementContainer).Elements(0)
        ' The field has exactly one relation property, and it holds one relation, to Customer.
        Dim relation = Assert.Single(Assert.IsType(Of PropertyRelation)(Assert.Single(DirectCast(field, IPropertyContainer).Properties.Where(Function(p) TypeOf p Is PropertyRelation))).Relations)
        Assert.Equal("Customer", relation.TableName)
        Assert.Equal({"Blocked", "Name"}, relation.Filters.Select(Function(f) f.FieldName))
        ' A filter's value is the text inside CONST( ) or FIELD( ), and FIELD marks the filter as
        ' a field filter.
        Assert.Equal({"No", "Name"}, relation.Filters.Select(Function(f) f.Value))
        Assert.Equal(FilterType.Field, relation.Filters(1).FilterType)

        Dim pageProperties = DirectCast(parser.Objs(1), IPropertyContainer).Properties
        Assert.Equal(2, pageProperties.Count)
        ' The page's first property is a container whose single section holds elements 1 and 2.
        Dim actions = Assert.Single(Assert.IsType(Of PropertyContainer)(pageProperties(0)).Sections)
        Assert.Equal({1, 2}, DirectCast(actions, IElementContainer).Elements.Select(Function(e) e.Id))
    End Sub

    <Fact>
    Public Sub FieldTakesValuesOfItsDataType()
        ' Field 1's data type becomes BigInteger, padded to the same width so the rest of the line
        ' stays in place.
        Dim parser = ParseHelper.Parse(Table.Replace(";Code20        ;CaptionML=ENU=No. }", ";BigInteger    ;CaptionML=ENU=No. }"))
        Dim field = DirectCast(DirectCast(parser.Objs(0).GetSectionBySectionType(SectionType.Fields), IElementContainer).Elements(0), ElementField)

        ' 3000000000 is above the Int32 maximum of 2147483647, so accepting it shows the field
        ' takes values past a 32-bit range; Many is not a number at all.
        Assert.True(field.CanHaveValue("3000000000"))
        Assert.False(field.CanHaveValue("Many"))
    End Sub

    <Theory>
    <InlineData("    { 1   ;   ;No.                 ;Code20        ", "no closing brace")>
    <InlineData("    { 1   ;   No.                 ;Code20         }", "a missing semicolon")>
    Public Sub MalformedFieldLineGivesMessageAtThatLine(line As String, fault As String)
        Dim parser = ParseHelper.Parse("OBJECT Table 50002 Broken
{
  yVZS[L
  {
" & line & "
    { 2   ;   ;Name                ;Text50         }
  }
}
")

        Dim message = Assert.Single(parser.CodeMessages.Messages)
        Assert.Equal(4, message.StartPosition.Line)
        ' The message starts at the closing brace when the line has one, otherwise at the line's
        ' end: the line's length for the missing brace, and the brace's index for the missing
        ' semicolon.
        Assert.True(If(line.Contains("}"), line.IndexOf("}"c), line.Length) = message.StartPosition.Character, fault)
    End Sub

    ''' <summary>
    ''' A value that ends without its bracket or closing quote is read to its end, and the rest of
    ''' the object after it.
    ''' </summary>
    <Theory>
    <InlineData("CalcFormula=Exist")>
    <InlineData("TableRelation=""Customer Ext")>
    Public Sub ValueCutShortLeavesTheRestOfTheObjectRead(value As String)
        ' The cut value replaces field 1's caption, so field 2, the key and the code all follow
        ' it.
        Dim parser = ParseHelper.Parse(Table.Replace("CaptionML=ENU=No. }", value & " }"))

        Assert.Equal("Check", Assert.Single(parser.Objs(0).Procedures).Name)
    End Sub

    <Fact>
    Public Sub TextWithoutObjectsGivesOneMessageAtTheStart()
        ' Settings are shared by all tests, so ErrorHandling is set back in Finally even when an
        ' assert fails.
        RalvaRel.Navgate.Parsing.Settings.ErrorHandling = False
        Try
            Dim message = Assert.Single(ParseHelper.Parse("").CodeMessages.Messages)
            Assert.Equal({0, 0}, {message.StartPosition.Line, message.StartPosition.Character})
        Finally
            RalvaRel.Navgate.Parsing.Settings.ErrorHandling = True
        End Try
    End Sub

End Class
