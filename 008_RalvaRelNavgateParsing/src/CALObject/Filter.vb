' Parses, rebuilds and validates one table filter entry: a field name, a filter type, an optional
' upper-limit and value-filter wrapper, and a value. ReadProperties pulls these parts from a
' PropReader, using GetFilterValue to find where the value ends, and records source ranges for the
' field name and the value. Parse later uses those ranges to register identification tokens and
' check field names against the given tables. RebuildText writes the parts back out, and
' EscapeFilter quotes the value when reading it back would otherwise end it too early.
Imports RalvaRel.Navgate.Parsing.Compiler
Imports RalvaRel.Navgate.Parsing.Parsing
Imports RalvaRel.Navgate.Parsing.Compiler.Tokens
Imports RalvaRel.Navgate.Parsing.Identification
Imports RalvaRel.Navgate.Parsing.CALObject.Properties
Imports RalvaRel.Navgate.Parsing.Navigate
Imports System.Text

Namespace CALObject

    Public NotInheritable Class Filter

#Region "Members/Properties"

        Public Property FieldName() As String
        Public Property FilterType() As FilterType
        Public Property Value() As String
        Public Property ValueIsFilter() As Boolean
        Public Property UpperLimit() As Boolean

        ''' <summary>
        ''' Source span of the field name, filled by ReadProperties and used by Parse to place the
        ''' field-name token.
        ''' </summary>
        Private Property RangeDeclare() As New Range
        ''' <summary>
        ''' Source span of the value, filled by ReadProperties and used by Parse when the value
        ''' names a field.
        ''' </summary>
        Private Property ValueRange() As New Range

#End Region

#Region "Methods"

        ''' <summary>
        ''' Appends the filter text in the order field name, type opener, optional wrappers, escaped
        ''' value, then the closing characters, and returns the sum of the counts from AppendSb.
        ''' </summary>
        Friend Function RebuildText(ByVal calCode As StringBuilder) As Integer
            Dim bytesWritten As Integer
            bytesWritten += calCode.AppendSb(FieldName.Escape(Is_Equals))
            Select Case Me.FilterType
                Case FilterType.Const
                    bytesWritten += calCode.AppendSb(IS_Bracketstring)
                Case FilterType.Filter
                    bytesWritten += calCode.AppendSb(Is_FilterStart)
                Case FilterType.Field
                    bytesWritten += calCode.AppendSb(Is_FieldStart)
            End Select
            If ValueIsFilter Then bytesWritten += calCode.AppendSb(Is_ValueFilterStart) + 1
            If UpperLimit Then bytesWritten += calCode.AppendSb(Is_UpperLimitStart) + 1
            ' The value and its own closing character are written together, so the wrapper closers
            ' follow after it.
            bytesWritten += calCode.AppendSb(EscapeFilter(Me.Value) & Is_Close)
            If ValueIsFilter Then calCode.Append(Is_Close)
            If UpperLimit Then calCode.Append(Is_Close)
            Return bytesWritten
        End Function

        ''' <summary>
        ''' Quotes the value only when needed: when Is_Close appears outside a pair of Is_Literal
        ''' characters, or when the value starts with Is_Leading.
        ''' </summary>
        Private Shared Function EscapeFilter(ByVal value As String) As String
            Dim needsQuotes As Boolean = False, inLiteral As Boolean = False
            Dim character As String
            For index As Integer = 1 To Len(value)
                character = Mid(value, index, 1)
                If character = Is_Literal Then
                    ' Each Is_Literal switches the state, so an Is_Close between two of them stays
                    ' plain text and needs no quotes.
                    inLiteral = Not inLiteral
                ElseIf character = Is_Close AndAlso Not inLiteral Then
                    needsQuotes = True
                End If
            Next
            If Left(value, 1) = Is_Leading Then needsQuotes = True
            If needsQuotes Then
                ' Doubles every BS_Filter inside the value before wrapping it in BS_Filter, so the
                ' quoted text can be read back with ReadQuoted.
                Return BS_Filter & Replace(value, BS_Filter, BS_DoubleFilter) & BS_Filter
            End If
            Return value
        End Function

        ''' <summary>
        ''' Reads the parts in a fixed order: field name, type keyword, optional upper-limit
        ''' keyword, optional filter keyword, value, then the closing characters.
        ''' </summary>
        Friend Sub ReadProperties(ByVal reader As PropReader)
            Dim filterKeyword As String
            RangeDeclare.StartLocation = reader.Location
            FieldName = reader.Read(61) 'Read next attirube name (fieldname=....)
            RangeDeclare.EndLocation = reader.Location - 1
            filterKeyword = reader.Read(40)
            If filterKeyword = IS_Bracketstring Then 'Const 
                FilterType = FilterType.Const
            ElseIf filterKeyword = Is_FilterType Then
                FilterType = FilterType.Filter
            ElseIf filterKeyword = FIELD_Keyword Then 'Keyword
                FilterType = FilterType.Field
            End If
            If reader.BaMid(reader.OffSet, 10) = UPPERLIMIT_Keyword Then
                UpperLimit = True
                ' Moves past the keyword and one more character, because the keyword's length is
                ' 10 and the offset grows by 11.
                reader.OffSet += 11
            End If
            If reader.BaMid(reader.OffSet, 6) = FILTER_Keyword Then
                ValueIsFilter = True
                reader.OffSet += 7
            End If
            ValueRange.StartLocation = reader.Location
            Value = GetFilterValue(reader)
            ValueRange.EndLocation = reader.Location
            ' Skips the closer of each wrapper read above, then the value's own closer, so the
            ' reader ends up after the whole entry.
            If ValueIsFilter Then reader.OffSet += 1
            If UpperLimit Then reader.OffSet += 1
            reader.OffSet += 1
        End Sub

        ''' <summary>
        ''' Returns the raw value text and leaves the offset on the closing Is_Close, or returns
        ''' Nothing if the stream ends first.
        ''' </summary>
        Public Shared Function GetFilterValue(ByVal reader As PropReader) As String
            Dim startValue As Integer
            Dim character As String
            Dim endReached As Boolean = False
            Dim inLiteral As Boolean = False
            ' Starts as True, so an Is_Literal at the very start of the value opens a literal.
            Dim previousIsOperator As Boolean = True
            If reader.ActiveCharacter = BS_Filter Then
                reader.OffSet += 1
                Return reader.ReadQuoted(34)
            End If
            startValue = reader.OffSet
            Do
                character = reader.ActiveCharacter
                If character = Is_Literal Then
                    If inLiteral Then
                        inLiteral = False
                    ElseIf previousIsOperator Then
                        inLiteral = True
                    End If
                ElseIf character = Is_Or OrElse character = Is_And OrElse character = Is_LessThan OrElse character = Is_Bracketstring OrElse character = Is_Equals OrElse character = Is_GreaterThan Then
                    previousIsOperator = True
                ElseIf character = Is_Close Then
                    If inLiteral Then
                        previousIsOperator = False
                    Else
                        ' Stops at the first Is_Close outside a literal and returns the text from
                        ' startValue up to, but not including, that character.
                        Return reader.BaMid(startValue, reader.OffSet - startValue)
                    End If
                Else
                    previousIsOperator = False
                End If
                reader.OffSet += 1
                endReached = reader.Eos
            Loop Until endReached
            Return Nothing
        End Function

        ''' <summary>
        ''' Gives only the field name and the value, without the type or any wrapper.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return FieldName & Is_Equals & Value
        End Function

        ''' <summary>
        ''' Field names are looked up in relatedTableNo. A value of type Field is looked up in
        ''' filterTableNo. Each name that is not found adds an error on its token.
        ''' </summary>
        Friend Sub Parse(ByVal parser As Parser, ByVal relatedTableNo As Integer, ByVal filterTableNo As Integer)
            Dim identToken As IToken
            If Not String.IsNullOrEmpty(FieldName) Then
                identToken = PlaceholderScope.AddIdentificationToken(parser.IdentificationTokens, RangeDeclare, FieldName)
                If Not Identifier.FindFieldByName(relatedTableNo, identToken) Then
                    parser.AddError(identToken, String.Format(String.Empty, FieldName))
                End If
            End If
            If FilterType = FilterType.Field AndAlso Not String.IsNullOrEmpty(Value) Then
                identToken = PlaceholderScope.AddIdentificationToken(parser.IdentificationTokens, ValueRange, Value)
                If Not Identifier.FindFieldByName(filterTableNo, identToken) Then
                    parser.AddError(identToken, String.Format(String.Empty, Value))
                End If
            End If
        End Sub

#End Region

    End Class

End Namespace
