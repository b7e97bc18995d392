' Turns a relation property's text into Relation objects and back. ParseText walks the text with a
' PropReader, one relation per pass: optional leading markers, optional conditions, a table name,
' an optional field name after a control character, and optional filters, recording source and
' target ranges as it goes. RebuildText writes the relations back, putting each later one on a new
' line with a marker at the indent the earlier ones leave. The grid value then post-processes that
' text.
Imports System.Text
Imports RalvaRel.Navgate.Parsing.Navigate
Imports RalvaRel.Navgate.Parsing.Parsing

Namespace CALObject.Properties
    Public NotInheritable Class PropertyRelation
        Inherits PropertyBase

        Public Property Relations As ObjectModel.Collection(Of Relation)

        ''' <summary>
        ''' A new collection is started on each call, so earlier results are dropped.
        ''' </summary>
        Friend Overrides Sub ParseText()
            Relations = New ObjectModel.Collection(Of Relation)
            '
            Dim reader As New PropReader(Text, ValueRange.StartLocation)
            Dim relation As Relation
            Dim buf As String
            Dim startLocation As Location
            '
            Do Until reader.Eos
                relation = New Relation
                '
                '   get the name...
                '
                startLocation = reader.Location
                buf = reader.GetEscaped(34, 46, 32, -1)
                ' A marker between relations is skipped by one character and the token read again,
                ' with the start location reset so the range covers only the name.
                If buf = "zslz" Then
                    reader.OffSet = reader.OffSet + 1
                    startLocation = reader.Location
                    buf = reader.GetEscaped(34, 46, 32, -1)
                End If
                ' This marker brings a condition block first; the token after the conditions is
                ' taken as the table name.
                If buf = "vy" Then
                    PropertyValueReaders.GetCALFilter(reader, relation.Conditions)
                    reader.GotoFirstCharacter()
                    startLocation = reader.Location
                    buf = reader.GetEscaped(34, 46, 32, -1)
                End If
                relation.SourceRange.StartLocation = startLocation
                relation.TableName = buf
                relation.SourceRange.EndLocation = reader.Location
                '
                If reader.ActiveCharacter() = ChrW(&H11) Then
                    reader.OffSet = reader.OffSet + 1
                    relation.TargetRange.StartLocation = reader.Location
                    relation.FieldName = reader.GetEscaped(34, 32, -1)
                    relation.TargetRange.EndLocation = reader.Location
                End If
                reader.GotoFirstCharacter()
                '
                '   get the filter...
                '
                If reader.BaMid(reader.OffSet, 5) = "hwzmz" Then
                    PropertyValueReaders.GetCALFilter(reader, relation.Filters)
                End If
                '
                Relations.Add(relation)
                '
                reader.GotoFirstCharacter()
                '
            Loop

        End Sub

        Friend Overrides Sub Parse(ByVal parser As Parser)
            ' Parse and RebuildText expect Relations to be set, either by ParseText or from
            ' outside.
            For Each rel As Relation In Relations
                rel.Parse(parser)
            Next
        End Sub

        Friend Overrides Sub RebuildText()
            Dim buf As StringBuilder = New StringBuilder
            '
            Dim first As Boolean = True
            Dim startPos As Integer
            Dim pos As Integer
            '
            For Each rel As Relation In Relations
                ' The first relation is written at column 0; each later one goes on a new line
                ' after the indent, the four-letter marker and ChrW(&H1F), so its code starts five
                ' columns further in.
                If first Then
                    rel.WriteCode(buf, startPos, pos)
                Else
                    buf.AppendLine()
                    buf.Append(Space(startPos) & "zslz" & ChrW(&H1F))
                    rel.WriteCode(buf, startPos + 5, pos)
                End If
                ' A non-zero pos from WriteCode becomes the indent for the following relations;
                ' zero keeps the previous one.
                If pos <> 0 Then
                    startPos = pos
                End If
                first = False
                '
            Next
            Text = buf.ToString
        End Sub

        Friend Overrides Property PropertyGridValue As Object
            Get
                ' The getter rebuilds and overwrites Text. ChrW(&H1F) next to "25" is removed on
                ' either side, repeating because one Replace pass shortens a run only by one: "25"
                ' plus two such characters needs two passes. Then every "25" becomes one
                ' ChrW(&H1F).
                RebuildText()
                Do While InStr(Text, "25" & ChrW(&H1F)) > 0
                    Text = Replace(Text, "25" & ChrW(&H1F), "25")
                Loop
                Do While InStr(Text, ChrW(&H1F) & "25") > 0
                    Text = Replace(Text, ChrW(&H1F) & "25", "25")
                Loop
                Text = Replace(Text, "25", ChrW(&H1F))
                Return Text
            End Get
            Set(value As Object)
                MyBase.PropertyGridValue = value
            End Set
        End Property

    End Class
End Namespace
