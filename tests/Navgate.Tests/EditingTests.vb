Imports RalvaRel.Navgate.Parsing.AddElement
Imports RalvaRel.Navgate.Parsing.CALObject
Imports RalvaRel.Navgate.Parsing.CALObject.Elements
Imports RalvaRel.Navgate.Parsing.CALObject.Properties
Imports RalvaRel.Navgate.Parsing.CALObject.Sections
Imports RalvaRel.Navgate.Parsing.CALObject.Variables
Imports RalvaRel.Navgate.Parsing.Navigate

''' <summary>
''' Editing a parsed object as the editor does: adding elements from the object tree's menu,
''' auto-correcting reported duplicates, and moving to an element by its path.
''' </summary>
Public Class EditingTests

    ''' <summary>
    ''' Table 50020: its global Counter and the parameter Value both have id 1000 in different
    ''' scopes, and its procedure, named Procedure, calls itself with the local Limit. The duplicate
    ''' test rewrites exact substrings of this text.
    ''' </summary>
    Private Const Demo As String =
"OBJECT Table 50020 Demo
{
  OBJECT-PROPERTIES
  {
  }

  {
  }
  yVZS[L
  {
    { 1   ;   ;No.                 ;Code20         }
    { 2   ;   ;Name                ;Text50         }
  }
  CODE
  {
    i~m
      Counter@1000 : Integer;

    Procedure@1000(Value@1000 : Integer);
    i~m
      Limit@1001 : Integer;
    BEGIN
      Limit := Value;
      Procedure(Limit);
    END;

    BEGIN
    END.
  }
}
"

    Private Shared Function Fields(obj As Obj) As ObjectModel.Collection(Of IElement)
        Return DirectCast(obj.GetSectionBySectionType(SectionType.Fields), IElementContainer).Elements
    End Function

    <Fact>
    Public Sub AddedElementsGetNewIdsAndNamesAndAreWritten()
        Dim obj As Obj = ParseHelper.Parse(Demo).Objs(0)

        Dim addVariable As New AddElementVariable(obj, VariableType.GlobalVariable)
        addVariable.Execute()
        Dim addProcedure As New AddElementProcedure(obj)
        addProcedure.Execute()
        Dim addField As New AddElementElement(obj.GetSectionBySectionType(SectionType.Fields))
        ' The field is added at field 1's No. and lands after it, so the ids become 1, 1000, 2.
        addField.Offset = Demo.IndexOf("No.")
        addField.Execute()

        Dim added As Variable = obj.Variables(1)
        ' The new global takes 1001, the id after Counter's 1000, and a name that differs from
        ' Counter even when case is ignored.
        Assert.Equal({1000, 1001}, obj.Variables.Select(Function(v) v.Id))
        Assert.NotEqual("Counter", added.Name, StringComparer.OrdinalIgnoreCase)
        Assert.Equal({"1000 Procedure", "1001 Procedure2"}, obj.Procedures.Select(Function(p) p.Id & " " & p.Name))
        Assert.Equal({1, 1000, 2}, Fields(obj).Select(Function(f) f.Id))
        ' The field's path has the same form that GetPath.ElementPath gives for the second field
        ' in the path test below.
        Assert.Equal({"50020.i1", "50020.j1", "50020.l0.z1"}, {addVariable.Path, addProcedure.Path, addField.Path})
        Dim text As String = DirectCast(obj, IPropertyContainer).GetCal()
        Assert.Contains(added.GetCal(), text)
        Assert.Contains("Procedure2@1001(", text)
        ' Reparsing the written text without messages shows that the adds write readable
        ' declarations.
        Dim again = ParseHelper.Parse(text)
        Assert.Empty(again.CodeMessages.Messages)
        Assert.Equal({"Procedure", "Procedure2"}, again.Objs(0).Procedures.Select(Function(p) p.Name))
        Assert.Equal({"Counter", added.Name}, again.Objs(0).Variables.Select(Function(v) v.Name))
        ' The second and third variable of one kind get names of their own too, added as the editor
        ' does: to the object read from the text written after the last add.
        Dim current As Obj = again.Objs(0)
        ' Each round adds one global to the object reparsed from the last written text; a count of
        ' case-blind distinct names equal to the round's number shows that no name repeats.
        For Each count In {3, 4}
            Call New AddElementVariable(current, VariableType.GlobalVariable).Execute()
            Dim parser = ParseHelper.Parse(DirectCast(current, IPropertyContainer).GetCal())
            Assert.Empty(parser.CodeMessages.Messages)
            current = parser.Objs(0)
            Assert.Equal(count, current.Variables.Select(Function(v) v.Name.ToUpper()).Distinct().Count())
        Next
    End Sub

    <Fact>
    Public Sub DuplicatesAreReportedAndAutoCorrectedToFreeIdsAndNames()
        ' Duplicates built into the text: field 2 renumbered 1, Limit given its parameter's id
        ' 1000, Total reusing Counter's id, counter repeating Counter's name in another case, and
        ' a second Procedure@1000 repeating the procedure's id and name.
        Dim text As String = Demo.Replace("{ 2   ;", "{ 1   ;").Replace("Limit@1001", "Limit@1000") _
            .Replace("Counter@1000 : Integer;", "Counter@1000 : Integer;" & vbLf & "      Total@1000 : Integer;" & vbLf & "      counter@1002 : Integer;") _
            .Replace("    BEGIN" & vbLf & "    END.", "    Procedure@1000();" & vbLf & "    BEGIN" & vbLf & "    END;" & vbLf & vbLf & "    BEGIN" & vbLf & "    END.")
        Dim parser = ParseHelper.Parse(text)
        Dim obj As Obj = parser.Objs(0)

        Dim messages = parser.CodeMessages.Messages
        Assert.Equal(6, messages.Count)
        ' Variables(1) is Total, the global that reuses id 1000.
        Dim duplicateId = messages.Single(Function(m) TypeOf m.Err Is RalvaRel.Navgate.Parsing.VariableIdCorrector AndAlso m.Err.PropertyContainer() Is obj.Variables(1))
        Assert.Equal(17, duplicateId.StartPosition.Line)
        For Each message In messages
            Assert.True(message.Err.CanAutoCorrect)
            message.Err.AutoCorrect()
        Next

        ' After the corrections the globals hold 1000 to 1002, the second procedure becomes 1001
        ' Procedure2, and the second field takes 1000 rather than 2.
        Assert.Equal({1000, 1001, 1002}, obj.Variables.Select(Function(v) v.Id))
        Assert.Equal(3, obj.Variables.Select(Function(v) v.Name.ToUpper()).Distinct().Count())
        Assert.Equal({1000, 1001}, obj.Procedures(0).Variables.Select(Function(v) v.Id))
        Assert.Equal({"1000 Procedure", "1001 Procedure2"}, obj.Procedures.Select(Function(p) p.Id & " " & p.Name))
        Assert.Equal({1, 1000}, Fields(obj).Select(Function(f) f.Id))
    End Sub

    <Fact>
    Public Sub PathOfFieldAndOfProcedureVariableLeadsToItInTheText()
        Dim parser = ParseHelper.Parse(Demo)
        Dim obj As Obj = parser.Objs(0)
        ' Index 1 is the local Limit; index 0 is the parameter Value.
        Dim limit As Variable = obj.Procedures(0).Variables(1)

        Dim fieldPath As String = GetPath.ElementPath(Fields(obj)(1))
        Dim variablePath As String = GetPath.VariablePath(limit)

        Assert.Equal({"50020.l0.z1", "50020.j0.i1"}, {fieldPath, variablePath})
        ' Positions are line:character, counted from 0. 11:15 is the N of Name in field 2's line,
        ' and 20:6 is where Limit is declared.
        Assert.Equal("11:15", GetPosition.Position(obj, fieldPath).ToString())
        Assert.Equal("20:6", GetPosition.Position(obj, variablePath).ToString())
        ' Go to definition from a use of the variable in the code.
        Dim variable = parser.GetIdentifierEntity(Demo.IndexOf("Limit :="))
        Dim procedure = parser.GetIdentifierEntity(Demo.IndexOf("Procedure(Limit)"))
        ' Go to definition lands on the declarations: Limit at 20:6 and the procedure header at
        ' 18:4.
        Assert.Equal({"20:6", "18:4"}, {variable.ObjectPosition().Position.ToString(), procedure.ObjectPosition().Position.ToString()})
    End Sub

End Class
