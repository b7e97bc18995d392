Imports System.Collections.ObjectModel
Imports System.Text.RegularExpressions
Imports System.Xml
Imports RalvaRel.Navgate.Parsing
Imports RalvaRel.Navgate.Parsing.CALObject
Imports RalvaRel.Navgate.Parsing.CALObject.Properties
Imports RalvaRel.Navgate.Parsing.CALObject.Sections
Imports RalvaRel.Navgate.Parsing.CALObject.Variables

''' <summary>
''' Reading objects from an XML export. The export's names are the code's own (hidden) names, which
''' XML does not allow as they stand: the file holds them in XML's name escaping (_xHHHH_), which
''' FileToObjs reads back.
''' </summary>
Public Class XmlToObjTests

    ''' <summary>
    ''' The export holds one table with two properties and an Extra element. It also has one field,
    ''' one key, a captioned global, and one procedure with a record parameter, a one-option local
    ''' and its code.
    ''' </summary>
    Private Const Export As String =
"<?xml version=""1.0"" encoding=""utf-8""?>
<p]UZ\KL>
  <p]UZ\K kFOZ=""Table"" qP=""50000"" q^RZ=""Demo"" Description=""Small"">
    <CaptionML>ENU=Demo</CaptionML>
    <Extra>
      <Part />
    </Extra>
    <yVZS[L>
      <Field v{=""1"" q^RZ=""Code"" Description=""Key field"" />
    </yVZS[L>
    <tZFL>
      <Key q^RZ=""Code"" Clustered=""true"" />
    </tZFL>
    <i^MV^]SZL>
      <GlobalVariable v{=""1000"" q^RZ=""Total"" kFOZ=""Integer"">
        <CaptionML>
          <Caption q^RZ=""ENU"" i^SJZ=""Sum"" />
        </CaptionML>
      </GlobalVariable>
    </i^MV^]SZL>
    <oMP\Z[JMZL>
      <Procedure v{=""1"" q^RZ=""Check"" vLzIZQK=""true"" zIZQKv[=""OnPosted"">
        <i^MV^]SZL>
          <Parameter v{=""1000"" q^RZ=""Rec"" kFOZ=""Record"" qP=""50000"" />
          <LocalVariable v{=""1001"" q^RZ=""Kind"" kFOZ=""Option"">
            <OptionString>
              <Option i^SJZ=""A"" />
            </OptionString>
          </LocalVariable>
        </i^MV^]SZL>
        <|P[Z>Total := 0;</|P[Z>
      </Procedure>
    </oMP\Z[JMZL>
  </p]UZ\K>
</p]UZ\KL>
"

    <Fact>
    Public Sub ExportOfATableReadsIntoAnObject()
        ' The reader needs the specification loaded before it maps names to types.
        Settings.SpecificationFile = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Specification.xml")
        Dim fileName As String = IO.Path.GetTempFileName()
        ' Element names after "<" or "</" and attribute names before =" are encoded with
        ' XmlConvert.EncodeName. Names already valid, like Description, stay as they are. The
        ' "<?xml" declaration is skipped because "?" is excluded from the element match.
        IO.File.WriteAllText(fileName, Regex.Replace(Export, "(?<=</?)[^\s/>?]+|(?<=\s)[^\s""=<>]+(?=="")", Function(m) XmlConvert.EncodeName(m.Value)))
        Dim objs As Collection(Of Obj)
        Try
            ' An element that is neither a property nor a section is passed over.
            Dim read = Task.Run(Function() New Xml.XmlToObj().FileToObjs(fileName))
            ' The read is bounded to ten seconds, so a read that never returns fails the test
            ' instead of hanging it.
            Assert.True(read.Wait(10000))
            objs = read.Result
        Finally
            ' The file is deleted before the assertions, which use only the objects already read.
            IO.File.Delete(fileName)
        End Try

        Dim table As Obj = Assert.Single(objs)
        Assert.Equal(ObjectType.Table, table.ObjectType)
        Assert.Equal(50000, table.ObjectNo)
        Assert.Equal("Demo", table.Name)
        Dim properties As IPropertyContainer = table
        ' The Description attribute comes before the CaptionML element. Extra adds no property.
        Assert.Equal({"Small", "ENU=Demo"}, properties.Properties.Select(Function(p) p.Text))

        Dim sections As Collection(Of ISection) = DirectCast(table, ISectionContainer).Sections
        Dim field = Assert.Single(sections(0).Elements)
        Assert.Equal(1, field.Id)
        Assert.Equal("Code", field.Name)
        ' The field's id and name attributes become its Id and Name, leaving Description as its
        ' only property.
        Assert.Equal("Key field", Assert.Single(field.Properties).Text)
        ' The key's name is likewise no property; Clustered="true" is read as a PropertyYesNo with
        ' Value True.
        Dim clustered = DirectCast(Assert.Single(Assert.Single(sections(1).Elements).Properties), PropertyYesNo)
        Assert.True(clustered.Value)

        Dim total As Variable = Assert.Single(table.Variables)
        Assert.Same(table, total.Parent)
        ' All four values are turned into strings so they can be compared in one array.
        Assert.Equal({"1000", "Total", "GlobalVariable", "Integer"}, {CStr(total.Id), total.Name, total.VariableType.ToString(), total.Value.ValueType.ToString()})
        Dim caption As Caption = Assert.Single(total.Captions.Items)
        Assert.Equal({"ENU", "Sum"}, {caption.LanguageCode, caption.Value})
        Dim check As Procedure = Assert.Single(table.Procedures)
        Assert.Equal("Check", check.Name)
        ' Variables keep their export order: the parameter, then the local.
        Assert.Equal({"Parameter", "LocalVariable"}, check.Variables.Select(Function(v) v.VariableType.ToString()))
        ' The parameter's object number comes from its own attribute.
        Assert.Equal(50000, check.Variables(0).Value.ObjectNo)
        Assert.Equal({"A"}, check.Variables(1).Options)
        ' An event procedure whose event has no variable of the object is written with its event.
        Assert.StartsWith("zizqk" & ChrW(31) & "OnPosted::Check@1(", Trim(DirectCast(check, IPropertyContainer).GetCal()))
    End Sub

End Class
