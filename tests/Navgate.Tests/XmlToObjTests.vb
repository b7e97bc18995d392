Imports System.Collections.ObjectModel
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports System.Xml
Imports RalvaRel.Navgate.Parsing
Imports RalvaRel.Navgate.Parsing.CALObject
Imports RalvaRel.Navgate.Parsing.CALObject.Properties
Imports RalvaRel.Navgate.Parsing.CALObject.Sections
Imports RalvaRel.Navgate.Parsing.CALObject.Variables

''' <summary>
''' Reading objects from an XML export. The export's names are the code's own (hidden) names, which
''' XML does not allow as they stand; the test writes them with XML's name escaping (_xHHHH_) and
''' reads them through a reader that unescapes them, handed to XmlToObj in place of the one
''' FileToObjs opens on a file.
''' </summary>
Public Class XmlToObjTests

    Private Const Export As String =
"<?xml version=""1.0"" encoding=""utf-8""?>
<p]UZ\KL>
  <p]UZ\K kFOZ=""Table"" qP=""50000"" q^RZ=""Demo"" Description=""Small"">
    <CaptionML>ENU=Demo</CaptionML>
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
      <Procedure v{=""1"" q^RZ=""Check"">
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

    Private NotInheritable Class UnescapingReader
        Inherits XmlTextReader

        Public Sub New(text As String)
            MyBase.New(New IO.StringReader(text))
        End Sub

        Public Overrides ReadOnly Property Name As String
            Get
                Return XmlConvert.DecodeName(MyBase.Name)
            End Get
        End Property
    End Class

    <Fact>
    Public Sub ExportOfATableReadsIntoAnObject()
        Settings.SpecificationFile = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Specification.xml")
        Dim escaped As String = Regex.Replace(Export, "(?<=</?)[^\s/>?]+|(?<=\s)[^\s""=<>]+(?=="")", Function(m) XmlConvert.EncodeName(m.Value))
        Dim reader As New UnescapingReader(escaped)
        Dim xmlToObj As New Xml.XmlToObj
        Dim flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
        GetType(Xml.XmlToObj).GetField("reader", flags).SetValue(xmlToObj, reader)
        ' As FileToObjs: three reads to the top-level element, then its objects.
        reader.Read()
        reader.Read()
        reader.Read()
        Dim objs As New Collection(Of Obj)
        GetType(Xml.XmlToObj).GetMethod("ReadObjects", flags).Invoke(xmlToObj, New Object() {objs, reader.Depth})

        Dim table As Obj = Assert.Single(objs)
        Assert.Equal(ObjectType.Table, table.ObjectType)
        Assert.Equal(50000, table.ObjectNo)
        Assert.Equal("Demo", table.Name)
        Dim properties As IPropertyContainer = table
        Assert.Equal({"Small", "ENU=Demo"}, properties.Properties.Select(Function(p) p.Text))

        Dim sections As Collection(Of ISection) = DirectCast(table, ISectionContainer).Sections
        Dim field = Assert.Single(sections(0).Elements)
        Assert.Equal(1, field.Id)
        Assert.Equal("Code", field.Name)
        Assert.Equal("Key field", Assert.Single(field.Properties).Text)
        Dim clustered = DirectCast(Assert.Single(Assert.Single(sections(1).Elements).Properties), PropertyYesNo)
        Assert.True(clustered.Value)

        Dim total As Variable = Assert.Single(table.Variables)
        Assert.Same(table, total.Parent)
        Assert.Equal({"1000", "Total", "GlobalVariable", "Integer"}, {CStr(total.Id), total.Name, total.VariableType.ToString(), total.Value.ValueType.ToString()})
        Dim caption As Caption = Assert.Single(total.Captions.Items)
        Assert.Equal({"ENU", "Sum"}, {caption.LanguageCode, caption.Value})
        Dim check As Procedure = Assert.Single(table.Procedures)
        Assert.Equal("Check", check.Name)
        Assert.Equal({"Parameter", "LocalVariable"}, check.Variables.Select(Function(v) v.VariableType.ToString()))
        Assert.Equal(50000, check.Variables(0).Value.ObjectNo)
        Assert.Equal({"A"}, check.Variables(1).Options)
    End Sub

End Class
