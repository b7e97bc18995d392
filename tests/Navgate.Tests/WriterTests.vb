Imports RalvaRel.Navgate.Parsing
Imports RalvaRel.Navgate.Parsing.CALObject
Imports RalvaRel.Navgate.Parsing.CALObject.Elements
Imports RalvaRel.Navgate.Parsing.CALObject.Properties
Imports RalvaRel.Navgate.Parsing.CALObject.Sections

''' <summary>
''' Writing objects back as C/AL text (Conversion.ObjToCALCode through GetCal, CalFileWriter) and
''' reading that text again. The text is in the program's own vocabulary: a field type with a length
''' is "\P[Z20" as ElementField writes it; a procedure without a VAR block has its first body line
''' empty, as Procedure writes it; a caption holding its ';' (ChrW(4)) is quoted with ChrW(29).
''' </summary>
Public Class WriterTests

    ''' <summary>
    ''' The table has three object properties, including an OnInsert trigger. It has two sections,
    ''' one of two fields and then one of one key, and a CODE block with six globals, two procedures
    ''' and documentation.
    ''' </summary>
    Private Const Table As String =
"OBJECT Table 50020 Ledger Entry
{
  OBJECT-PROPERTIES
  {
    Date=03.04.25;
    Time=08:15:00;
    Modified=Yes;
    VersionList=LED1.00;
  }

  {
    Description=Posted entries;
    CaptionML=ENU=Ledger Entry;
    OnInsert=
               Counter := Counter + 1;
             END;

  }
  yVZS[L
  {
    { 1   ;   ;Entry No.           ;Integer       ;Description=Key field;
                                                   CaptionML=ENU=Entry No. }
    { 2   ;   ;Customer No.        ;\P[Z20        ;CaptionML=ENU=" & ChrW(29) & "Cust" & ChrW(4) & "No." & ChrW(29) & " }
  }
  tZFL
  {
    {    ;Entry No.                               ;Clustered=Yes }
  }
  CODE
  {
    i~m
      Counter@1000 : Integer;
      Cust@1001 : Record 50020;
      Status@1002 : 'Open,Posted';
      Greeting@1003 : TextConst 'ENU=Hello;DEU=Hallo';
      Totals@1004 : ARRAY [2,3] OF Decimal;
      Remark@1005 : Text[30];

    dHandlerFunctions(MsgHandler)]
    Check@1(Value@1000 : Integer;Rec@1001 : Record 50020) Result@1002 : Boolean;
    i~m
      Limit@1003 : Integer;
    BEGIN
      Limit := 10;

      EXIT(Value > Limit);
    END;

    Reset@2();

      Counter := 0;
    END;

    BEGIN
    {

      Ledger entries:

        posted only.
    }
    END.
  }
}
"

    ''' <summary>   The parts of the object that its text holds, one line each.   </summary>
    Private Shared Function Describe(obj As Obj) As List(Of String)
        ' Each Describe line joins its values with "|". The lists are compared line for line, so
        ' any changed value or any change of order fails a round-trip test.
        Dim lines As New List(Of String) From {
            String.Join("|", obj.ObjectType, obj.ObjectNo, obj.Name, obj.ObjectDate, obj.ObjectTime, obj.Modified, obj.VersionList, obj.Documentation)}
        DescribeProperties(DirectCast(obj, IPropertyContainer), lines)
        DescribeSections(obj, lines)
        ' Object globals come first. Then, for each procedure, come its name|id|code line, its
        ' properties, its variables and finally its exit value.
        DescribeVariables(obj.Variables, lines)
        For Each procedure As Procedure In obj.Procedures
            lines.Add(String.Join("|", procedure.Name, procedure.Id, procedure.Code))
            DescribeProperties(procedure, lines)
            DescribeVariables(procedure.Variables, lines)
            ' Only procedures with a return variable add a line here: Check has Result@1002, while
            ' Reset adds nothing.
            If procedure.ExitValue IsNot Nothing Then DescribeVariables({procedure.ExitValue}, lines)
        Next
        Return lines
    End Function

    Private Shared Sub DescribeSections(container As ISectionContainer, lines As List(Of String))
        ' Each section gives a header line and then one line per element, each followed by that
        ' element's properties.
        For Each section As ISection In container.Sections
            lines.Add("section " & section.SectionId)
            For Each element As IElement In section.Elements
                lines.Add(String.Join("|", element.ElementId, element.Id, element.Name))
                DescribeProperties(element, lines)
            Next
        Next
    End Sub

    Private Shared Sub DescribeProperties(container As IPropertyContainer, lines As List(Of String))
        ' A container without a property list is skipped rather than enumerated.
        If container.Properties Is Nothing Then Return
        For Each prop As IProperty In container.Properties
            Dim caption = TryCast(prop, PropertyCaption)
            Dim trigger = TryCast(prop, PropertyProcedure)
            ' Captions are written as the language code glued to the value and joined by ";". ENU
            ' with Cust+ChrW(4)+No. gives "ENUCust"+ChrW(4)+"No.". Triggers show their code, and
            ' every other property shows its Text.
            lines.Add(prop.PropertyId & "=" &
                If(caption IsNot Nothing, String.Join(";", caption.Captions.Items.Select(Function(c) c.LanguageCode & c.Value)),
                If(trigger IsNot Nothing, trigger.Procedure.Code, prop.Text)))
            ' A property that is itself a PropertyContainer holds sections, like the page's
            ' actions, so they are described through DescribeSections.
            If TypeOf prop Is PropertyContainer Then DescribeSections(DirectCast(prop, PropertyContainer), lines)
        Next
    End Sub

    Private Shared Sub DescribeVariables(variables As IEnumerable(Of Variables.Variable), lines As List(Of String))
        For Each item As Variables.Variable In variables
            ' A missing list and an empty list both give an empty field here, so the comparison
            ' does not tell them apart. Totals' ARRAY [2,3] gives "2,3".
            lines.Add(String.Join("|", item.VariableType, item.Name, item.Id, item.Value.ValueType, item.Value.Length, item.Value.ObjectNo,
                If(item.Value.Dimensions Is Nothing, "", String.Join(",", item.Value.Dimensions)),
                If(item.Options Is Nothing, "", String.Join(",", item.Options)),
                If(item.Captions Is Nothing, "", String.Join(";", item.Captions.Items.Select(Function(c) c.LanguageCode & c.Value)))))
        Next
    End Sub

    <Fact>
    Public Sub ObjectWrittenWithGetCalReadsBackIntoTheSameObject()
        ' Assert.Single checks that exactly one object was read and returns it.
        Dim read As Obj = Assert.Single(ParseHelper.Parse(Table).Objs)
        Dim text As String = DirectCast(read, IPropertyContainer).GetCal()

        Dim parser = ParseHelper.Parse(text)

        ' The text written by GetCal must parse without any message.
        Assert.Empty(parser.CodeMessages.Messages)
        Dim again As Obj = Assert.Single(parser.Objs)
        Dim expected = Describe(read)
        Assert.Equal(expected, Describe(again))
        ' All the parts were read, so the comparison covers them.
        Assert.Equal({"Counter", "Cust", "Status", "Greeting", "Totals", "Remark"}, again.Variables.Select(Function(v) v.Name))
        Assert.Equal({"Check", "Reset"}, again.Procedures.Select(Function(p) p.Name))
        Assert.Contains("EXIT(Value > Limit);", again.Procedures(0).Code)
        Assert.Contains("Counter := 0;", again.Procedures(1).Code)
        ' After normalising to LF, the six-space indentation shared by the lines is removed and
        ' the extra two spaces before "posted only." are kept. The blank line after "{" becomes
        ' the leading "".
        Assert.Equal({"", "Ledger entries:", "", "  posted only."}, Split(Replace(again.Documentation, vbCrLf, vbLf), vbLf))
        ' Description, CaptionML and OnInsert count. The OBJECT-PROPERTIES values are held in the
        ' header fields instead.
        Assert.Equal(3, DirectCast(again, IPropertyContainer).Properties.Count)
        ' The sections keep their order: two fields, then one key.
        Assert.Equal({2, 1}, DirectCast(again, ISectionContainer).Sections.Select(Function(s) s.Elements.Count))
        ' This is checked on the first read: the ChrW(29) quotes are gone while the ChrW(4) inside
        ' the caption stays.
        Assert.Contains(expected, Function(line) line.EndsWith("=ENUCust" & ChrW(4) & "No."))
    End Sub

    <Fact>
    Public Sub BlankLinesOutlastTheCollapseOfCrLfLineBreaks()
        Dim read As Obj = ParseHelper.Parse(Table).Objs(0)
        ' As GetCal writes on Windows: CRLF line breaks, two of them collapsed into one.
        Dim text As String = Replace(Replace(DirectCast(read, IPropertyContainer).GetCal(), vbLf, vbCrLf), vbCrLf & vbCrLf, vbCrLf)

        Dim again As Obj = ParseHelper.Parse(text).Objs(0)

        ' The object read from the collapsed text must describe exactly like the original.
        Assert.Equal(Describe(read), Describe(again))
    End Sub

    <Fact>
    Public Sub PropertyGridEditsShowInTheWrittenText()
        Dim obj As Obj = ParseHelper.Parse(Table).Objs(0)
        ' The first field is Entry No., and the first key is the one on Entry No.
        Dim field As IPropertyContainer = DirectCast(obj, ISectionContainer).GetSectionBySectionType(SectionType.Fields).Elements(0)
        Dim key As IPropertyContainer = DirectCast(obj, ISectionContainer).GetSectionBySectionType(SectionType.Keys).Elements(0)
        ' Property ids are looked up by their key names in the loaded specification.
        Dim description As Integer = PropertyType.GetByKey("Description").Id
        Dim clustered As Integer = PropertyType.GetByKey("Clustered").Id

        ' As the property grid sets a value: checked, then set, then the container written.
        Assert.True(field.ValidPropertyGridValue(description, "Main key"))
        field.SetPropertyGridValue(description, "Main key")
        ' Setting Clustered to False is written back as "Clustered=No }".
        key.SetPropertyGridValue(clustered, False)
        DirectCast(obj, IPropertyContainer).SetPropertyGridValue(description, "All entries")
        ' Reset had no HandlerFunctions property before this call.
        DirectCast(obj.Procedures(1), IPropertyContainer).SetPropertyGridValue(PropertyType.HandlerFunctions, "Confirm")
        DirectCast(obj.Procedures(1), IPropertyContainer).SetPropertyGridValue(PropertyType.Local, True)

        Assert.Contains("Description=Main key", field.GetCal())
        Assert.Contains("Clustered=No }", key.GetCal())
        ' The grid writes back only the edited container: its id, type and length stay.
        Dim coded As IPropertyContainer = DirectCast(obj, ISectionContainer).GetSectionBySectionType(SectionType.Fields).Elements(1)
        coded.SetPropertyGridValue(description, "Account")
        ' The edited element is written with single spaces between its separators instead of the
        ' source's column padding, but its id, name and type are unchanged.
        Assert.StartsWith("{ 2 ; ;Customer No. ;\P[Z20 ;", coded.GetCal())
        ' The written procedure keeps its name@id form.
        Assert.Contains("Reset@2(", DirectCast(obj.Procedures(1), IPropertyContainer).GetCal())
        Dim text As String = DirectCast(obj, IPropertyContainer).GetCal()
        Assert.Contains("Description=All entries;", text)
        ' A property the procedure lacked is added and written as its attribute line.
        Assert.Contains("dHandlerFunctions(Confirm)]", text)
        Dim again As Obj = ParseHelper.Parse(text).Objs(0)
        ' The added property reads back from the rewritten text with its value.
        Assert.Equal("Confirm", DirectCast(again.Procedures(1), IPropertyContainer).GetPropertyByPropertyType(PropertyType.HandlerFunctions).Text)
        ' CStr(True) is "True", so name and Local are compared as one string array.
        Assert.Equal({"Reset", "True"}, {again.Procedures(1).Name, CStr(again.Procedures(1).Local)})
        ' A value cleared in the grid passes the check of a table or page number and is ignored.
        For Each reference As IProperty In {New TableReferenceProperty, New PageNoProperty, New ObjectReferenceProperty}
            ' Nothing passes the validity check for each of the three reference property types.
            Assert.True(reference.ValidPropertyGridValue(Nothing))
            reference.PropertyGridValue = Nothing
            Assert.Null(reference.Text)
        Next
        ' A permissions value set replaces the one read; the object type is set by its name.
        Dim permissions As Integer = PropertyType.GetByKey("Permissions").Id
        ' This copy of the table has Permissions in place of its Description.
        Dim ledger As Obj = ParseHelper.Parse(Table.Replace("Description=Posted entries;", "Permissions=TableData 18=MV;")).Objs(0)
        DirectCast(ledger, IPropertyContainer).SetPropertyGridValue(permissions, "TableData 18=MVR")
        ' A single permission entry remains, so the set value replaced the entry read rather than
        ' adding a second one.
        Assert.True(Assert.Single(DirectCast(ledger.GetPropertyByPropertyType(permissions), PropertyPermissions).Permissions).Modify)
        DirectCast(ledger, IPropertyContainer).SetPropertyGridValue(PropertyType.ObjectType, "Codeunit")
        ' The type is set by the name "Codeunit", and ObjectType then holds that type's id.
        Assert.Equal(ObjectType.GetByKey("Codeunit").Id, ledger.ObjectType)
        ' A permissions value the object lacked is added.
        DirectCast(obj, IPropertyContainer).SetPropertyGridValue(permissions, "TableData 18=MV")
        ' obj still has its Description and no permissions, so the value is added with object
        ' number 18.
        Assert.Equal(18, Assert.Single(DirectCast(obj.GetPropertyByPropertyType(permissions), PropertyPermissions).Permissions).ObjectNo)
    End Sub

    <Fact>
    Public Sub CreateFileWritesObjectsThatReadBackIntoBoth()
        ' The page's actions stand in a property.
        Dim objs = ParseHelper.Parse(Table & "OBJECT Page 50021 Ledger Card
{
  OBJECT-PROPERTIES
  {
  }

  {
    Sections=~\KVPQL
    {
      { 1       ;CaptionML=ENU=Post }
      { 2       ;CaptionML=ENU=Print;
                 Description=To the printer }
    }
    CaptionML=ENU=Ledger;
  }
}
").Objs
        ' GetTempFileName creates an empty file, which CreateFile writes over.
        Dim fileName As String = IO.Path.GetTempFileName()
        Try
            ' VB needs Call to invoke a method directly on a New expression used as a statement.
            Call New RalvaRel.Navgate.Parsing.CalFileWriter().CreateFile(objs, fileName)

            Dim again = ParseHelper.Parse(IO.File.ReadAllText(fileName)).Objs
            ' Both objects, the table and the page, must come back from the one file.
            Assert.Equal(2, again.Count)
            Assert.Equal(Describe(objs(0)), Describe(again(0)))
            Assert.Equal(Describe(objs(1)), Describe(again(1)))
            ' The action's Description is reached through the Sections property container, which
            ' DescribeSections walks.
            Assert.Contains(Describe(again(1)), Function(line) line.EndsWith("=To the printer"))
        Finally
            IO.File.Delete(fileName)
        End Try
    End Sub

    <Fact>
    Public Sub ReorderObjectPutsPropertiesInTheSpecificationsOrder()
        Dim obj As Obj = ParseHelper.Parse(Table).Objs(0)

        ' The object's properties are reordered in place.
        ReorderProperties.ReorderObject(obj)

        Dim names = Function(c As IPropertyContainer) c.Properties.Select(Function(p) PropertyType.GetById(p.PropertyId).Name)
        ' The source order was Description, CaptionML, OnInsert; the specification puts them in
        ' reverse.
        Assert.Equal({"OnInsert", "CaptionML", "Description"}, names(obj))
        Dim field As IElement = DirectCast(obj, ISectionContainer).GetSectionBySectionType(SectionType.Fields).Elements(0)
        ' Any bdg property is left out, so only the order of CaptionML before Description is
        ' checked; the text had Description first.
        Assert.Equal({"CaptionML", "Description"}, names(field).Where(Function(n) n <> "bdg"))
    End Sub

End Class
