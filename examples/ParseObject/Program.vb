Imports RalvaRel.Navgate.Parsing
Imports RalvaRel.Navgate.Parsing.CALObject.Properties
Imports RalvaRel.Navgate.Parsing.CALObject.Sections
Imports RalvaRel.Navgate.Parsing.Parsing

''' <summary>
''' Reads the C/AL object text file named on the command line, parses it with the parser library and
''' prints the objects read and the messages, with their line and character (both from 1).
''' </summary>
Module Program

    Function Main(args As String()) As Integer
        If args.Length <> 1 Then
            Console.Error.WriteLine("usage: ParseObject file.txt")
            Return 2
        End If

        Settings.SpecificationFile = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Specification.xml")
        Dim parser As New Parser
        parser.CALCode = IO.File.ReadAllBytes(args(0))
        parser.Parse()

        If parser.Objs IsNot Nothing Then
            For Each obj In parser.Objs
                Dim elements As Integer = 0
                For Each section As ISection In DirectCast(obj, ISectionContainer).Sections
                    elements += section.Elements.Count
                Next
                Console.WriteLine("{0} {1} {2}: {3} properties, {4} elements, {5} variables, {6} procedures",
                                  obj.ObjectTypeName, obj.ObjectNo, obj.Name, DirectCast(obj, IPropertyContainer).Properties.Count,
                                  elements, obj.Variables.Count, obj.Procedures.Count)
            Next
        End If
        For Each message In parser.CodeMessages.Messages
            Console.WriteLine("line {0}, character {1}: {2}", message.StartPosition.Line + 1, message.StartPosition.Character + 1, message.Description)
        Next
        Return If(parser.CodeMessages.Messages.Count = 0, 0, 1)
    End Function

End Module
