' Reads, writes and parses a property whose value is a code procedure. Read uses the reader's
' column where the value starts as the body's indent. It either reads an optional variable block
' and then the indented body lines into Procedure, or, for other non-empty first-line text, keeps
' only a name and stops. Write emits the name with a separator and hands the code to Procedure,
' and Parse forwards to it.
Imports System.Text
Imports RalvaRel.Navgate.Parsing.Conversion
Imports RalvaRel.Navgate.Parsing.CALObject.Variables
Imports RalvaRel.Navgate.Parsing.Parsing

Namespace CALObject.Properties
    Partial Public NotInheritable Class PropertyProcedure
        Inherits PropertyBase

        Private Property ProcedureName As String
        Public Property Procedure As Procedure

        ''' <summary>
        ''' Read expects Procedure to be set already, since both paths that fill it dereference it.
        ''' </summary>
        Friend Overrides Sub Read(ByVal reader As ObjReader)
            Dim buf As StringBuilder = New StringBuilder
            Dim startBodyPos As Integer
            Dim line As String
            Dim localBodySetup As Boolean

            ' This is the column where the value begins: body lines are indented two columns past
            ' it, and a non-space character back at this column ends the body.
            startBodyPos = reader.Character
            line = reader.ReadLine()
            ProcedureName = ""
            ' The marker line opens a variable block whose declarations run until the reader is
            ' back at the value's column, after which the body follows.
            If line = "i~m" Then
                AddVariableDecl(reader, Procedure, startBodyPos + 2, VariableType.LocalVariable)
                reader.SkipLineEnding()
            ElseIf line <> "" Then
                ProcedureName = line
                reader.OffSet -= 3
                Select Case reader.ActiveCharacter()
                    Case 59
                        ProcedureName = Mid(line, 1, Len(line) - 1)
                    Case 125
                        reader.OffSet -= 1
                        ProcedureName = Mid(line, 1, Len(line) - 2)
                End Select
                Return
            End If

            Procedure.CodeRange.StartLocation = reader.Location
            Do
                If reader.AtLineEnd() Then
                    buf.AppendLine("")
                    reader.SkipLineBreak()
                Else
                    ' With startBodyPos 10, a line with text at column 12 is body and its text
                    ' from column 12 on is appended, while text at column 10 closes the body.
                    reader.Character = startBodyPos
                    ' The word that ends the body stands at its column, as the program writes it.
                    If reader.ActiveCharacter() <> 32 Then
                        Procedure.CodeRange.EndLocation = reader.Location - 1
                        localBodySetup = True
                        reader.SkipLineEnding()
                    Else
                        reader.Character = startBodyPos + 2
                        buf.AppendLine(reader.ReadLine())
                    End If
                End If
            Loop Until localBodySetup

            Procedure.Code = buf.ToString
        End Sub

        Friend Overrides Sub Write(codeBuilder As CodeBuilder, startPos As Integer, afterPromoted As Boolean, addSpaces As Boolean)
            If addSpaces Then
                codeBuilder.Code.Append(Space(startPos))
            End If
            '
            codeBuilder.Code.Append(PropertyName & ChrW(2))
            '
            If IsNothing(Procedure) Then
                ' Offsets follow the name's length: with startPos 4 and an 8-letter name, the
                ' empty-code writer gets 11 and the procedure writer 13.
                AddCALCodeProperty(codeBuilder.Code, startPos + Len(PropertyName) - 1)
            Else
                Procedure.WriteProcedureCode(codeBuilder, startPos + Len(PropertyName) + 1)
            End If
        End Sub
        '
        Friend Overrides Sub Parse(parser As Parser)
            If Not IsNothing(Procedure) Then
                Procedure.Parse(parser)
            End If
        End Sub

        Private Shared Sub AddVariableDecl(ByVal reader As ObjReader, ByVal variableContainer As IVariableContainer, ByRef startBodyPos As Integer, ByVal [type] As VariableType)
            reader.GotoNextCharacter()
            ' The loop stops at the column two before the value passed in; Read passes
            ' startBodyPos + 2, so it ends back at the value's own column.
            Do Until reader.Character = (startBodyPos - 2)
                AddVariable(reader, variableContainer, [type])
                reader.SkipLineEnding()
                ' Spaces only: the line of the body's first word may hold no word.
                reader.SkipSpace()
            Loop
        End Sub

    End Class
End Namespace
