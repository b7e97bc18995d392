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

        Dim obj As Obj = Assert.Single(parser.Objs)
        Assert.Equal(ObjectType.Table, obj.ObjectType)
        Assert.Equal(50000, obj.ObjectNo)
        Assert.Equal("Customer Ext", obj.Name)
        Assert.Equal(#12/15/2026#, obj.ObjectDate)
        Assert.True(obj.Modified)
        Assert.Equal("EXT1.00", obj.VersionList)
        Assert.Equal("Customer extension.", obj.Documentation)

        Dim properties = DirectCast(obj, IPropertyContainer).Properties
        Assert.Equal(2, properties.Count)
        Dim caption = Assert.IsType(Of PropertyCaption)(properties(0))
        Assert.Equal("Customer", Assert.Single(caption.Captions.Items).Value)
        Dim trigger = Assert.IsType(Of PropertyProcedure)(properties(1))
        Assert.Equal(13, trigger.Procedure.CodeRange.StartLocation.Position.Line)
        Assert.Equal(14, trigger.Procedure.CodeRange.EndLocation.Position.Line)

        Dim fields = DirectCast(obj.GetSectionBySectionType(SectionType.Fields), IElementContainer).Elements
        Assert.Equal({1, 2}, fields.Select(Function(f) f.Id))
        Assert.Equal({"No.", "Name"}, fields.Select(Function(f) f.Name))
        Assert.Equal("Full name", DirectCast(fields(1), ElementBase).GetPropertyValue(PropertyType.GetByKey("Description").Id))
        Dim key = Assert.Single(DirectCast(obj.GetSectionBySectionType(SectionType.Keys), IElementContainer).Elements)
        Assert.Equal("No.", key.Name)
        Assert.True(PropertyFunctions.PropertyYes(key, PropertyType.GetByKey("Clustered").Id))

        Dim counter = Assert.Single(obj.Variables)
        Assert.Equal("Counter", counter.Name)
        Assert.Equal(1000, counter.Id)
        Assert.Equal(ValueType.Integer, counter.Value.ValueType)

        Dim check = Assert.Single(obj.Procedures)
        Assert.Equal("Check", check.Name)
        Assert.Equal(1, check.Id)
        Assert.Equal({"Value", "Limit"}, check.Variables.Select(Function(v) v.Name))
        Assert.Equal(New VariableType() {VariableType.Parameter, VariableType.LocalVariable}, check.Variables.Select(Function(v) v.VariableType).ToArray())
        Assert.Equal(36, check.CodeRange.StartLocation.Position.Line)
        Assert.Equal(38, check.CodeRange.EndLocation.Position.Line)
    End Sub

    <Fact>
    Public Sub TwoObjectsReadIntoTwo()
        Dim parser = ParseHelper.Parse(Table & "OBJECT Codeunit 50001 Customer Tools
{

  {
  }
  CODE
  {
    BEGIN
    END.
  }
}
")

        Assert.Equal({"Customer Ext", "Customer Tools"}, parser.Objs.Select(Function(o) o.Name))
        Assert.Equal(ObjectType.GetByKey("Codeunit").Id, parser.Objs(1).ObjectType)
        Assert.Equal(47, DirectCast(parser.Objs(1), IPropertyContainer).Range.StartLocation.Position.Line)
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
        Assert.True(If(line.Contains("}"), line.IndexOf("}"c), line.Length) = message.StartPosition.Character, fault)
    End Sub

End Class
