Imports RalvaRel.Navgate.Parsing
Imports RalvaRel.Navgate.Parsing.Parsing

' The parser's settings, registries and reference cache are shared, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Parses C/AL object text as the program does: the shipped specification loaded, the text given to
''' a Parser as bytes, then Parse.
''' </summary>
Friend Module ParseHelper

    Friend Function Parse(text As String) As Parser
        Settings.SpecificationFile = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Specification.xml")
        Dim parser As New Parser
        parser.CALCode = System.Text.Encoding.Default.GetBytes(text)
        parser.Parse()
        Return parser
    End Function

End Module
