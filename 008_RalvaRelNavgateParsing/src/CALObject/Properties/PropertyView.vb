' Turns the text of a view property into sorting fields, an order type and filters, writes them
' back as text, and checks them against table numbers. ParseText reads three optional sections in
' a fixed order, sorting fields, then order, then filters, and calls GotoFirstCharacter after each
' section it consumes. RebuildText writes the same sections in the same order, with a separator
' only between sections that are present. Parse gets table numbers from Parent only when Parent
' implements IRelationProvider.
Imports RalvaRel.Navgate.Parsing.Parsing
Imports RalvaRel.Navgate.Parsing.Navigate

Namespace CALObject.Properties
    Public NotInheritable Class PropertyView
        Inherits PropertyBase

        ''' <summary>
        ''' Stays Nothing until ParseText finds a sorting section. RebuildText and Parse skip the
        ''' section while it is Nothing.
        ''' </summary>
        Public Property SortingFields() As System.Collections.ObjectModel.Collection(Of Field)

        ''' <summary>
        ''' A value of 0 counts as no order, and then the rebuild methods write no order section.
        ''' </summary>
        Public Property OrderType() As RalvaRel.Navgate.Parsing.CALObject.OrderType

        ''' <summary>
        ''' Both rebuild methods and Parse skip the filter section while this is Nothing.
        ''' </summary>
        Public Property Filters() As System.Collections.ObjectModel.Collection(Of Filter)

        Friend Overrides Sub ParseText()

            Dim p As New PropReader(Text, ValueRange.StartLocation) 'Make a ProReader that reads from the start of the view string

            ' When the BaMid slice of 8 at OffSet matches, the offset steps past it and the text
            ' from there up to ReadTill(-1) becomes the field list.
            If p.BaMid(p.OffSet, 8) = StaticInitializer.awo("") Then
                p.OffSet = p.OffSet + 8
                Dim startLocation As Location = p.Location
                Dim fieldsText As String = p.ReadTill(-1)
                ' Drops the last character of what ReadTill returned, so only the field names and
                ' their separators stay.
                fieldsText = Mid(fieldsText, 1, Len(fieldsText) - 1)
                ParseText_SortingFields(startLocation, fieldsText)
                ' Moves on to where the next section starts, so the order check below begins at
                ' the right place.
                p.GotoFirstCharacter()
            End If

            If p.BaMid(p.OffSet, 6) = StaticInitializer.awo("") Then
                p.OffSet = p.OffSet + 6
                ' Reads 41 characters. Only an exact match gives Descending, and any other text
                ' gives Ascending.
                If p.Read(41) = StaticInitializer.awo("{ZL\ZQ[VQX") Then
                    Me.OrderType = RalvaRel.Navgate.Parsing.CALObject.OrderType.Descending
                Else
                    Me.OrderType = RalvaRel.Navgate.Parsing.CALObject.OrderType.Ascending
                End If
                p.GotoFirstCharacter()
            End If

            If p.BaMid(p.OffSet, 5) = "" Then
                PropertyValueReaders.GetCALFilter(p, Filters)
            End If

        End Sub

        Friend Overrides Sub RebuildText()
            Dim sb As New System.Text.StringBuilder()

            ' These six PropertyId values get the multi-line layout, and every other value gets
            ' the single-line one.
            If (PropertyId = PropertyType.bdq Or PropertyId = PropertyType.bcJ Or PropertyId = PropertyType.bcT Or PropertyId = PropertyType.bcU Or PropertyId = PropertyType.bcK Or PropertyId = PropertyType.bcN) Then
                RebuildText_MultiLine(sb)
            Else
                RebuildText_SingleLine(sb)
            End If

            '-
            Text = sb.ToString()
        End Sub

        ''' <summary>
        ''' Splits the text at each separator character. Each Field gets its name and a range offset
        ''' from startLocation, and the range ends at the separator's offset. Example: for 3
        ''' characters with the separator at 2, the first field spans offsets 0 to 1 and the second
        ''' spans 2 to 3.
        ''' </summary>
        Private Sub ParseText_SortingFields(ByVal startLocation As Location, ByVal fieldsText As String)
            Dim lastSeparator As Integer
            Dim i As Integer

            SortingFields = New System.Collections.ObjectModel.Collection(Of Field)()

            For i = 1 To Len(fieldsText)
                If Mid(fieldsText, i, 1) = StaticInitializer.awo(ChrW(19)) Then
                    Dim sortingField As New Field
                    sortingField.Range.StartLocation = startLocation + lastSeparator
                    sortingField.Name = Mid(fieldsText, lastSeparator + 1, i - lastSeparator - 1)
                    sortingField.Range.EndLocation = startLocation + i - 1
                    SortingFields.Add(sortingField)
                    lastSeparator = i
                End If
            Next

            ' After the loop, i equals Len + 1, so this adds the text after the last separator.
            ' Empty text gives an empty collection. Text that ends with a separator gives a last
            ' field with an empty name.
            If Len(fieldsText) > 0 Then
                Dim sortingField As New Field
                sortingField.Range.StartLocation = startLocation + lastSeparator
                sortingField.Name = Mid(fieldsText, lastSeparator + 1, i - lastSeparator - 1)
                sortingField.Range.EndLocation = startLocation + i - 1
                SortingFields.Add(sortingField)
            End If
        End Sub

        ''' <summary>
        ''' position adds up the lengths returned by AppendSb and is passed to FieldTextRebuilder
        ''' and Relation.WriteFilters. This method adds nothing to it for the text that those
        ''' helpers append.
        ''' </summary>
        Private Sub RebuildText_SingleLine(ByRef sb As System.Text.StringBuilder)
            Dim isFirst As Boolean
            Dim position As Integer
            Dim filtersFlag As Boolean

            isFirst = True
            If Not IsNothing(SortingFields) Then
                position += ParseFunctions.AppendSb(sb, StaticInitializer.awo(""))
                FieldTextRebuilder.RebuildText(sb, SortingFields, position)
                position += ParseFunctions.AppendSb(sb, StaticInitializer.awo(ChrW(22)))
                isFirst = False
            End If

            ' A separator goes before the order section only when the sorting section was written
            ' before it.
            If Me.OrderType <> 0 Then
                If Not isFirst Then
                    position += ParseFunctions.AppendSb(sb, StaticInitializer.awo(ChrW(31)))
                End If
                Select Case Me.OrderType
                    Case RalvaRel.Navgate.Parsing.CALObject.OrderType.Descending
                        position += ParseFunctions.AppendSb(sb, StaticInitializer.awo("pm{zm" & ChrW(23) & "{ZL\ZQ[VQX" & ChrW(22)))
                    Case RalvaRel.Navgate.Parsing.CALObject.OrderType.Ascending
                        position += ParseFunctions.AppendSb(sb, StaticInitializer.awo("pm{zm" & ChrW(23) & "~L\ZQ[VQX" & ChrW(22)))
                End Select
                isFirst = False
            End If

            ' The filter section gets a separator when either earlier section was written.
            If Not IsNothing(Filters) Then
                If Not isFirst Then
                    position += ParseFunctions.AppendSb(sb, StaticInitializer.awo(ChrW(31)))
                End If
                position += ParseFunctions.AppendSb(sb, StaticInitializer.awo("hwzmz" & ChrW(23)))
                Relation.WriteFilters(sb, position, Filters, filtersFlag)
                sb.Append(StaticInitializer.awo(ChrW(22)))
            End If
        End Sub

        ''' <summary>
        ''' Uses the same section order as the single-line form, but puts a line break plus
        ''' Space(indent) between sections. Filters are written with indent + 6 as their position.
        ''' </summary>
        Private Sub RebuildText_MultiLine(ByRef sb As System.Text.StringBuilder)
            Dim isFirst As Boolean
            Dim position As Integer
            Dim indent As Integer
            Dim filtersFlag As Boolean

            isFirst = True
            If Not IsNothing(SortingFields) Then
                ParseFunctions.AppendSb(sb, StaticInitializer.awo(""))
                FieldTextRebuilder.RebuildText(sb, SortingFields, position)
                ParseFunctions.AppendSb(sb, StaticInitializer.awo(ChrW(22)))
                isFirst = False
            End If

            If Me.OrderType <> 0 Then
                If Not isFirst Then
                    sb.AppendLine()
                    sb.Append(Space(indent))
                End If
                Select Case Me.OrderType
                    Case RalvaRel.Navgate.Parsing.CALObject.OrderType.Descending
                        sb.Append(StaticInitializer.awo("pm{zm" & ChrW(23) & "{ZL\ZQ[VQX" & ChrW(22)))
                    Case RalvaRel.Navgate.Parsing.CALObject.OrderType.Ascending
                        sb.Append(StaticInitializer.awo("pm{zm" & ChrW(23) & "~L\ZQ[VQX" & ChrW(22)))
                End Select
                isFirst = False
            End If

            If Not IsNothing(Filters) Then
                If Not isFirst Then
                    sb.AppendLine()
                    sb.Append(Space(indent))
                End If
                sb.Append(StaticInitializer.awo(""))
                Relation.WriteFilters(sb, indent + 6, Filters, filtersFlag)
                sb.Append(StaticInitializer.awo(ChrW(22)))
            End If
        End Sub

        ''' <summary>
        ''' Both table numbers stay 0 when there is nothing to check or Parent does not implement
        ''' IRelationProvider, and 0 is then passed on to the checks.
        ''' </summary>
        Friend Overrides Sub Parse(ByVal parser As Parser)
            Dim filterTableNo As Integer
            Dim relatedTableNo As Integer

            If Not IsNothing(SortingFields) Or Not IsNothing(Filters) Then
                Dim relationProvider As IRelationProvider = TryCast(Parent, IRelationProvider)
                If Not IsNothing(relationProvider) Then
                    relatedTableNo = relationProvider.RelatedTableNo()
                    filterTableNo = relationProvider.FilterTableNo()
                End If
            End If

            If Not IsNothing(SortingFields) Then
                For Each sortingField As Field In SortingFields
                    ' Each sorting field is checked only against the related table number.
                    sortingField.ValidateIdentifier(parser, relatedTableNo)
                Next
            End If

            If Not IsNothing(Filters) Then
                For Each viewFilter As Filter In Filters
                    ' Each filter gets both the related table number and the filter table number.
                    viewFilter.Parse(parser, relatedTableNo, filterTableNo)
                Next
            End If
        End Sub
    End Class 'PropertyView
End Namespace
