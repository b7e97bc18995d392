' Describes the type of an expression or variable for type checking: its kind (ValueType), a
' declared Length, a FillLength for content placed into it, an ObjectNo for object-typed values
' and optional array Dimensions. The four arithmetic operators work out the result type of a
' binary expression from the two operand kinds through nested Select Case tables, and each call
' returns a new Value. ComparableTo, CanConvertTo and CausesOverflow answer compatibility
' questions between two descriptors. Array support runs in order: AddDimensions parses the
' declared sizes, TestDimensions checks constant indexes against them and RemoveDimension yields
' the element type after one level of indexing.
Imports System.Collections.ObjectModel
Imports RalvaRel.Navgate.Parsing.CALObject

Namespace CALObject
    ''' <summary>
    ''' Holds type information only, never actual data. The operators and the comparison methods
    ''' read both descriptors and do not modify them; after construction, only AddDimensions and the
    ''' property setters change a descriptor.
    ''' </summary>
    Public NotInheritable Class Value
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Leaves Length, FillLength and ObjectNo at 0 and Dimensions at Nothing. The other members
        ''' read these as no declared length, no known fill, no object and a scalar.
        ''' </summary>
        Public Sub New(valueType As CALObject.ValueType)
            Me.ValueType = valueType
        End Sub

        Public Sub New(valueType As CALObject.ValueType, length As Integer)
            Me.ValueType = valueType
            Me.Length = length
        End Sub

        ''' <summary>
        ''' The + operator uses this overload for concatenated text, giving a result with Length 0
        ''' and the summed FillLength of both operands.
        ''' </summary>
        Public Sub New(valueType As CALObject.ValueType, length As Integer, fillLength As Integer)
            Me.ValueType = valueType
            Me.Length = length
            Me.FillLength = fillLength
        End Sub

        ''' <summary>
        ''' Takes the kind as a raw number and casts it to ValueType without checking, so objectType
        ''' must match a member of the enum. TypeString casts it back with CInt when looking up the
        ''' object name. Length and FillLength stay 0.
        ''' </summary>
        Public Sub New(objectType As Integer, objectNo As Integer)
            ValueType = CType(objectType, CALObject.ValueType)
            Me.ObjectNo = objectNo
        End Sub

        ''' <summary>
        ''' A positive Length is appended in parentheses, so Text with Length 30 prints as Text(30),
        ''' while Length 0 prints the kind alone. ObjectNo and Dimensions are not included;
        ''' TypeString is the member that shows ObjectNo.
        ''' </summary>
        Public Overrides Function ToString() As String
            If (Length > 0) Then
                Return String.Format("{0}({1})", ValueType, Length)
            End If
            Return ValueType.ToString()
        End Function

        ''' <summary>
        ''' Looks up the left kind, then the right kind; each listed pair returns a fresh Value that
        ''' carries only the kind, with no Length or ObjectNo. A pair that is not listed drops out
        ''' of both Select blocks to the fallback at the end. For example, Integer + BigInteger
        ''' gives BigInteger, BigInteger + Decimal gives Decimal and Number + BigInteger gives
        ''' Number.
        ''' </summary>
        Public Shared Operator +(value1 As Value, value2 As Value) As Value
            Select Case value1.ValueType
                ' A None left operand takes its result from the right operand alone. The listed
                ' numeric kinds and Duration keep their kind, while Char becomes Integer, so None
                ' + Char gives Integer.
                Case ValueType.None
                    Select Case value2.ValueType
                        Case ValueType.BigInteger
                            Return New Value(ValueType.BigInteger)
                        Case ValueType.Char
                            Return New Value(ValueType.Integer)
                        Case ValueType.Decimal
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Duration
                            Return New Value(ValueType.Duration)
                        Case ValueType.Integer
                            Return New Value(ValueType.Integer)
                        Case ValueType.Number
                            Return New Value(ValueType.Number)
                        Case ValueType.Option
                            Return New Value(ValueType.Option)
                    End Select
                Case ValueType.BigInteger
                    Select Case value2.ValueType
                        Case ValueType.BigInteger
                            Return New Value(ValueType.BigInteger)
                        Case ValueType.Char
                            Return New Value(ValueType.BigInteger)
                        Case ValueType.Decimal
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Duration
                            Return New Value(ValueType.Duration)
                        Case ValueType.Integer
                            Return New Value(ValueType.BigInteger)
                        Case ValueType.Number
                            Return New Value(ValueType.Number)
                        Case ValueType.Option
                            Return New Value(ValueType.BigInteger)
                    End Select
                ' Any two of the four text kinds concatenate to Text. A text kind paired with
                ' anything else finds no branch and ends at the fallback, which gives Error unless
                ' the other side is Unknown.
                Case ValueType.BigText, ValueType.Code, ValueType.Text, ValueType.TextConst
                    If (value2.ValueType = ValueType.Text) Or (value2.ValueType = ValueType.Code) Or (value2.ValueType = ValueType.TextConst) Or (value2.ValueType = ValueType.BigText) Then
                        ' The result has Length 0, meaning no declared maximum, and a FillLength
                        ' that sums both sides. Code with FillLength 4 plus Text with FillLength 6
                        ' gives Text with FillLength 10, which CausesOverflow can then test
                        ' against a target's Length.
                        Return New Value(ValueType.Text, 0, value1.FillLength + value2.FillLength)
                    End If
                ' Char behaves as an integer here. Char + Char and Char + Option both give
                ' Integer, while a wider numeric partner such as BigInteger or Decimal decides the
                ' result.
                Case ValueType.Char
                    Select Case value2.ValueType
                        Case ValueType.BigInteger
                            Return New Value(ValueType.BigInteger)
                        Case ValueType.Char
                            Return New Value(ValueType.Integer)
                        Case ValueType.Decimal
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Duration
                            Return New Value(ValueType.Duration)
                        Case ValueType.Integer
                            Return New Value(ValueType.Integer)
                        Case ValueType.Number
                            Return New Value(ValueType.Number)
                        Case ValueType.Option
                            Return New Value(ValueType.Integer)
                    End Select
                ' Adding a listed number or a Duration to a Date keeps the Date kind. Date + Date
                ' has no branch and so reaches the fallback.
                Case ValueType.Date
                    Select Case value2.ValueType
                        Case ValueType.BigInteger
                            Return New Value(ValueType.Date)
                        Case ValueType.Char
                            Return New Value(ValueType.Date)
                        Case ValueType.Duration
                            Return New Value(ValueType.Date)
                        Case ValueType.Integer
                            Return New Value(ValueType.Date)
                        Case ValueType.Number
                            Return New Value(ValueType.Date)
                        Case ValueType.Option
                            Return New Value(ValueType.Date)
                    End Select
                ' DateTime keeps its kind when a listed numeric kind or a Duration is added to it.
                Case ValueType.DateTime
                    Select Case value2.ValueType
                        Case ValueType.BigInteger
                            Return New Value(ValueType.DateTime)
                        Case ValueType.Char
                            Return New Value(ValueType.DateTime)
                        Case ValueType.Integer
                            Return New Value(ValueType.DateTime)
                        Case ValueType.Number
                            Return New Value(ValueType.DateTime)
                        Case ValueType.Option
                            Return New Value(ValueType.DateTime)
                        Case ValueType.Duration
                            Return New Value(ValueType.DateTime)
                    End Select
                Case ValueType.Decimal
                    Select Case value2.ValueType
                        Case ValueType.BigInteger
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Char
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Decimal
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Duration
                            Return New Value(ValueType.Duration)
                        Case ValueType.Integer
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Number
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Option
                            Return New Value(ValueType.Decimal)
                    End Select
                ' A Duration on the left keeps the Duration kind with each listed numeric partner
                ' and with another Duration.
                Case ValueType.Duration
                    Select Case value2.ValueType
                        Case ValueType.Duration
                            Return New Value(ValueType.Duration)
                        Case ValueType.Char
                            Return New Value(ValueType.Duration)
                        Case ValueType.Decimal
                            Return New Value(ValueType.Duration)
                        Case ValueType.Integer
                            Return New Value(ValueType.Duration)
                        Case ValueType.Number
                            Return New Value(ValueType.Duration)
                        Case ValueType.Option
                            Return New Value(ValueType.Duration)
                    End Select
                Case ValueType.Integer
                    Select Case value2.ValueType
                        Case ValueType.BigInteger
                            Return New Value(ValueType.BigInteger)
                        Case ValueType.Char
                            Return New Value(ValueType.Integer)
                        Case ValueType.Decimal
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Duration
                            Return New Value(ValueType.Duration)
                        Case ValueType.Integer
                            Return New Value(ValueType.Integer)
                        Case ValueType.Number
                            Return New Value(ValueType.Number)
                        Case ValueType.Option
                            Return New Value(ValueType.Integer)
                    End Select
                ' Option is treated as an integer, so Option + Option gives Integer rather than
                ' Option, and Option + Decimal gives Decimal.
                Case ValueType.Option
                    Select Case value2.ValueType
                        Case ValueType.BigInteger
                            Return New Value(ValueType.BigInteger)
                        Case ValueType.Char
                            Return New Value(ValueType.Integer)
                        Case ValueType.Decimal
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Duration
                            Return New Value(ValueType.Duration)
                        Case ValueType.Integer
                            Return New Value(ValueType.Integer)
                        Case ValueType.Number
                            Return New Value(ValueType.Number)
                        Case ValueType.Option
                            Return New Value(ValueType.Integer)
                    End Select
                ' Time plus a listed numeric kind or a Duration stays Time. Time + Time has no
                ' branch.
                Case ValueType.Time
                    Select Case value2.ValueType
                        Case ValueType.BigInteger
                            Return New Value(ValueType.Time)
                        Case ValueType.Char
                            Return New Value(ValueType.Time)
                        Case ValueType.Integer
                            Return New Value(ValueType.Time)
                        Case ValueType.Number
                            Return New Value(ValueType.Time)
                        Case ValueType.Decimal
                            Return New Value(ValueType.Time)
                        Case ValueType.Option
                            Return New Value(ValueType.Time)
                        Case ValueType.Duration
                            Return New Value(ValueType.Time)
                    End Select
                ' Number outranks Integer, BigInteger, Char and Option but yields to Decimal, so
                ' Number + Integer gives Number and Number + Decimal gives Decimal.
                Case ValueType.Number
                    Select Case value2.ValueType
                        Case ValueType.BigInteger
                            Return New Value(ValueType.Number)
                        Case ValueType.Char
                            Return New Value(ValueType.Number)
                        Case ValueType.Decimal
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Duration
                            Return New Value(ValueType.Duration)
                        Case ValueType.Integer
                            Return New Value(ValueType.Number)
                        Case ValueType.Number
                            Return New Value(ValueType.Number)
                        Case ValueType.Option
                            Return New Value(ValueType.Number)
                    End Select
            End Select
            ' Reached whenever no branch above returned, including left kinds that have no Case at
            ' all, such as Boolean. An Unknown on either side gives Unknown, so an operand whose
            ' type is already unresolved yields Unknown rather than Error.
            If (value1.ValueType = ValueType.Unknown) Or (value2.ValueType = ValueType.Unknown) Then
                Return New Value(ValueType.Unknown)
            End If
            Return New Value(ValueType.Error)
        End Operator

        ''' <summary>
        ''' Uses the same lookup scheme and the same Unknown-or-Error fallback as +, but it differs
        ''' for points in time and for text. No text kind has a Case on the left, so Text - Text
        ''' gives Error.
        ''' </summary>
        Public Shared Operator -(value1 As Value, value2 As Value) As Value
            Select Case value1.ValueType
                ' Unlike +, None - Option gives Integer rather than Option.
                Case ValueType.None
                    Select Case value2.ValueType
                        Case ValueType.BigInteger
                            Return New Value(ValueType.BigInteger)
                        Case ValueType.Char
                            Return New Value(ValueType.Integer)
                        Case ValueType.Decimal
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Duration
                            Return New Value(ValueType.Duration)
                        Case ValueType.Integer
                            Return New Value(ValueType.Integer)
                        Case ValueType.Number
                            Return New Value(ValueType.Number)
                        Case ValueType.Option
                            Return New Value(ValueType.Integer)
                    End Select
                Case ValueType.BigInteger
                    Select Case value2.ValueType
                        Case ValueType.BigInteger
                            Return New Value(ValueType.BigInteger)
                        Case ValueType.Char
                            Return New Value(ValueType.BigInteger)
                        Case ValueType.Decimal
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Duration
                            Return New Value(ValueType.Duration)
                        Case ValueType.Integer
                            Return New Value(ValueType.BigInteger)
                        Case ValueType.Number
                            Return New Value(ValueType.Number)
                        Case ValueType.Option
                            Return New Value(ValueType.BigInteger)
                    End Select
                Case ValueType.Char
                    Select Case value2.ValueType
                        Case ValueType.BigInteger
                            Return New Value(ValueType.BigInteger)
                        Case ValueType.Char
                            Return New Value(ValueType.Integer)
                        Case ValueType.Decimal
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Duration
                            Return New Value(ValueType.Duration)
                        Case ValueType.Integer
                            Return New Value(ValueType.Integer)
                        Case ValueType.Number
                            Return New Value(ValueType.Number)
                        Case ValueType.Option
                            Return New Value(ValueType.Integer)
                        ' A Text whose Length is exactly 1 counts as a single character, so Char -
                        ' Text(1) gives Integer. Any other Length, including 0, gives Error
                        ' directly without reaching the fallback.
                        Case ValueType.Text
                            If value2.Length = 1 Then Return New Value(ValueType.Integer)
                            Return New Value(ValueType.Error)
                    End Select
                Case ValueType.Decimal
                    Select Case value2.ValueType
                        Case ValueType.BigInteger
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Char
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Decimal
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Duration
                            Return New Value(ValueType.Duration)
                        Case ValueType.Integer
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Number
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Option
                            Return New Value(ValueType.Decimal)
                    End Select
                Case ValueType.Duration
                    Select Case value2.ValueType
                        Case ValueType.Duration
                            Return New Value(ValueType.Duration)
                        Case ValueType.Char
                            Return New Value(ValueType.Duration)
                        Case ValueType.Decimal
                            Return New Value(ValueType.Duration)
                        Case ValueType.Integer
                            Return New Value(ValueType.Duration)
                        Case ValueType.Number
                            Return New Value(ValueType.Duration)
                        Case ValueType.Option
                            Return New Value(ValueType.Duration)
                    End Select
                Case ValueType.Integer
                    Select Case value2.ValueType
                        Case ValueType.BigInteger
                            Return New Value(ValueType.BigInteger)
                        Case ValueType.Char
                            Return New Value(ValueType.Integer)
                        Case ValueType.Decimal
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Duration
                            Return New Value(ValueType.Duration)
                        Case ValueType.Integer
                            Return New Value(ValueType.Integer)
                        Case ValueType.Number
                            Return New Value(ValueType.Number)
                        Case ValueType.Option
                            Return New Value(ValueType.Integer)
                    End Select
                Case ValueType.Number
                    Select Case value2.ValueType
                        Case ValueType.BigInteger
                            Return New Value(ValueType.Number)
                        Case ValueType.Char
                            Return New Value(ValueType.Number)
                        Case ValueType.Decimal
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Duration
                            Return New Value(ValueType.Duration)
                        Case ValueType.Integer
                            Return New Value(ValueType.Number)
                        Case ValueType.Number
                            Return New Value(ValueType.Number)
                        Case ValueType.Option
                            Return New Value(ValueType.Number)
                    End Select
                Case ValueType.Date
                    Select Case value2.ValueType
                        Case ValueType.BigInteger
                            Return New Value(ValueType.Date)
                        Case ValueType.Char
                            Return New Value(ValueType.Date)
                        ' The difference of two Dates is an Integer, while a Date minus a listed
                        ' number or a Duration stays a Date.
                        Case ValueType.Date
                            Return New Value(ValueType.Integer)
                        Case ValueType.Duration
                            Return New Value(ValueType.Date)
                        Case ValueType.Integer
                            Return New Value(ValueType.Date)
                        Case ValueType.Number
                            Return New Value(ValueType.Date)
                        Case ValueType.Option
                            Return New Value(ValueType.Date)
                        Case ValueType.Decimal
                            Return New Value(ValueType.Date)
                    End Select
                Case ValueType.Option
                    Select Case value2.ValueType
                        Case ValueType.BigInteger
                            Return New Value(ValueType.BigInteger)
                        Case ValueType.Char
                            Return New Value(ValueType.Integer)
                        Case ValueType.Decimal
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Duration
                            Return New Value(ValueType.Duration)
                        Case ValueType.Integer
                            Return New Value(ValueType.Integer)
                        Case ValueType.Number
                            Return New Value(ValueType.Number)
                        Case ValueType.Option
                            Return New Value(ValueType.Integer)
                    End Select
                Case ValueType.Time
                    Select Case value2.ValueType
                        Case ValueType.BigInteger
                            Return New Value(ValueType.Time)
                        Case ValueType.Char
                            Return New Value(ValueType.Time)
                        Case ValueType.Duration
                            Return New Value(ValueType.Time)
                        Case ValueType.Integer
                            Return New Value(ValueType.Time)
                        Case ValueType.Number
                            Return New Value(ValueType.Time)
                        ' Time - Time gives Integer, in the same way as Date - Date.
                        Case ValueType.Time
                            Return New Value(ValueType.Integer)
                        Case ValueType.Option
                            Return New Value(ValueType.Time)
                        Case ValueType.Decimal
                            Return New Value(ValueType.Time)
                    End Select
                Case ValueType.DateTime
                    Select Case value2.ValueType
                        Case ValueType.BigInteger
                            Return New Value(ValueType.DateTime)
                        Case ValueType.Char
                            Return New Value(ValueType.DateTime)
                        Case ValueType.Duration
                            Return New Value(ValueType.DateTime)
                        Case ValueType.Integer
                            Return New Value(ValueType.DateTime)
                        Case ValueType.Number
                            Return New Value(ValueType.DateTime)
                        ' Subtracting a Time or a DateTime from a DateTime gives a Duration;
                        ' subtracting a listed number or a Duration keeps DateTime.
                        Case ValueType.Time
                            Return New Value(ValueType.Duration)
                        Case ValueType.Option
                            Return New Value(ValueType.DateTime)
                        Case ValueType.DateTime
                            Return New Value(ValueType.Duration)
                    End Select
            End Select
            If (value1.ValueType = ValueType.Unknown) Or (value2.ValueType = ValueType.Unknown) Then
                Return New Value(ValueType.Unknown)
            End If
            Return New Value(ValueType.Error)
        End Operator

        ''' <summary>
        ''' Multiplication has no Case for None, text, Date, Time or DateTime on the left. These all
        ''' reach the fallback and give Error unless one side is Unknown. The numeric pairs rank as
        ''' in +, so Integer * Number gives Number and Number * Decimal gives Decimal.
        ''' </summary>
        Public Shared Operator *(value1 As Value, value2 As Value) As Value
            Select Case value1.ValueType
                Case ValueType.BigInteger
                    Select Case value2.ValueType
                        Case ValueType.BigInteger
                            Return New Value(ValueType.BigInteger)
                        Case ValueType.Char
                            Return New Value(ValueType.BigInteger)
                        Case ValueType.Decimal
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Duration
                            Return New Value(ValueType.BigInteger)
                        Case ValueType.Integer
                            Return New Value(ValueType.BigInteger)
                        Case ValueType.Number
                            Return New Value(ValueType.Number)
                        Case ValueType.Option
                            Return New Value(ValueType.BigInteger)
                    End Select
                Case ValueType.Char
                    Select Case value2.ValueType
                        Case ValueType.BigInteger
                            Return New Value(ValueType.BigInteger)
                        Case ValueType.Char
                            Return New Value(ValueType.Integer)
                        Case ValueType.Decimal
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Duration
                            Return New Value(ValueType.Integer)
                        Case ValueType.Integer
                            Return New Value(ValueType.Integer)
                        Case ValueType.Number
                            Return New Value(ValueType.Number)
                        Case ValueType.Option
                            Return New Value(ValueType.Integer)
                    End Select
                Case ValueType.Decimal
                    Select Case value2.ValueType
                        Case ValueType.BigInteger
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Char
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Decimal
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Duration
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Integer
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Number
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Option
                            Return New Value(ValueType.Decimal)
                    End Select
                ' A Duration on the left keeps its kind when scaled by any of the listed numeric
                ' kinds.
                Case ValueType.Duration
                    Select Case value2.ValueType
                        Case ValueType.BigInteger
                            Return New Value(ValueType.Duration)
                        Case ValueType.Char
                            Return New Value(ValueType.Duration)
                        Case ValueType.Decimal
                            Return New Value(ValueType.Duration)
                        Case ValueType.Integer
                            Return New Value(ValueType.Duration)
                        Case ValueType.Number
                            Return New Value(ValueType.Duration)
                        Case ValueType.Option
                            Return New Value(ValueType.Duration)
                    End Select
                Case ValueType.Integer
                    Select Case value2.ValueType
                        Case ValueType.BigInteger
                            Return New Value(ValueType.BigInteger)
                        Case ValueType.Char
                            Return New Value(ValueType.Integer)
                        Case ValueType.Decimal
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Duration
                            Return New Value(ValueType.Integer)
                        Case ValueType.Integer
                            Return New Value(ValueType.Integer)
                        Case ValueType.Number
                            Return New Value(ValueType.Number)
                        Case ValueType.Option
                            Return New Value(ValueType.Integer)
                    End Select
                Case ValueType.Number
                    Select Case value2.ValueType
                        Case ValueType.BigInteger
                            Return New Value(ValueType.Number)
                        Case ValueType.Char
                            Return New Value(ValueType.Number)
                        Case ValueType.Decimal
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Duration
                            Return New Value(ValueType.Number)
                        Case ValueType.Integer
                            Return New Value(ValueType.Number)
                        Case ValueType.Number
                            Return New Value(ValueType.Number)
                        Case ValueType.Option
                            Return New Value(ValueType.Number)
                    End Select
                Case ValueType.Option
                    Select Case value2.ValueType
                        Case ValueType.BigInteger
                            Return New Value(ValueType.BigInteger)
                        Case ValueType.Char
                            Return New Value(ValueType.Integer)
                        Case ValueType.Decimal
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Duration
                            Return New Value(ValueType.Integer)
                        Case ValueType.Integer
                            Return New Value(ValueType.Integer)
                        Case ValueType.Number
                            Return New Value(ValueType.Number)
                        Case ValueType.Option
                            Return New Value(ValueType.Integer)
                    End Select
            End Select
            If (value1.ValueType = ValueType.Unknown) Or (value2.ValueType = ValueType.Unknown) Then
                Return New Value(ValueType.Unknown)
            End If
            Return New Value(ValueType.Error)
        End Operator

        ''' <summary>
        ''' Division gives Decimal for every pair it lists, including Integer / Integer and Char /
        ''' Char. Left kinds without a Case, None among them, end at the same Unknown-or-Error
        ''' fallback.
        ''' </summary>
        Public Shared Operator /(value1 As Value, value2 As Value) As Value
            Select Case value1.ValueType
                Case ValueType.BigInteger
                    Select Case value2.ValueType
                        Case ValueType.BigInteger
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Char
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Decimal
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Duration
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Integer
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Number
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Option
                            Return New Value(ValueType.Decimal)
                    End Select
                Case ValueType.Char
                    Select Case value2.ValueType
                        Case ValueType.BigInteger
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Char
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Decimal
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Duration
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Integer
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Number
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Option
                            Return New Value(ValueType.Decimal)
                    End Select
                Case ValueType.Decimal
                    Select Case value2.ValueType
                        Case ValueType.BigInteger
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Char
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Decimal
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Duration
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Integer
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Number
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Option
                            Return New Value(ValueType.Decimal)
                    End Select
                Case ValueType.Duration
                    Select Case value2.ValueType
                        Case ValueType.BigInteger
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Char
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Decimal
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Integer
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Number
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Option
                            Return New Value(ValueType.Decimal)
                    End Select
                Case ValueType.Integer
                    Select Case value2.ValueType
                        Case ValueType.BigInteger
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Char
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Decimal
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Duration
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Integer
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Number
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Option
                            Return New Value(ValueType.Decimal)
                    End Select
                Case ValueType.Number
                    Select Case value2.ValueType
                        Case ValueType.BigInteger
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Char
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Decimal
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Duration
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Integer
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Number
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Option
                            Return New Value(ValueType.Decimal)
                    End Select
                Case ValueType.Option
                    Select Case value2.ValueType
                        Case ValueType.BigInteger
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Char
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Decimal
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Duration
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Integer
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Number
                            Return New Value(ValueType.Decimal)
                        Case ValueType.Option
                            Return New Value(ValueType.Decimal)
                    End Select
            End Select
            If (value1.ValueType = ValueType.Unknown) Or (value2.ValueType = ValueType.Unknown) Then
                Return New Value(ValueType.Unknown)
            End If
            Return New Value(ValueType.Error)
        End Operator

        ''' <summary>
        ''' Decides from the kinds alone whether Me and value2 may be compared, with Me's kind
        ''' choosing the rule. Length matters only for the single-character Text check, and ObjectNo
        ''' and Dimensions are ignored. For example, Integer against Decimal is True, and Date
        ''' against DateTime is False.
        ''' </summary>
        Public Function ComparableTo(value2 As Value) As Boolean
            Select Case ValueType
                ' These kinds compare only with exactly the same kind.
                Case ValueType.Action, ValueType.Boolean, ValueType.Date, ValueType.DateFormula, ValueType.DateTime, ValueType.FieldRef, ValueType.GUID, ValueType.RecordID, ValueType.Time, ValueType.TransactionType, ValueType.ExecutionMode, ValueType.TextEncoding, ValueType.Field, ValueType.Key, ValueType.Table, ValueType.Label
                    If ValueType <> value2.ValueType Then Return False
                    Return True
                ' DotNet and Value as the receiver compare with anything, without looking at
                ' value2.
                Case ValueType.DotNet, ValueType.Value
                    Return True
                Case ValueType.Char
                    Select Case value2.ValueType
                        Case ValueType.Integer, ValueType.Number, ValueType.Decimal, ValueType.BigInteger, ValueType.Option, ValueType.Duration, ValueType.Char, ValueType.Byte
                            Return True
                        Case ValueType.Text
                            ' A Text is comparable with a Char only when its declared Length is
                            ' exactly 1; Length 0 does not count.
                            Return (value2.Length = 1)
                        Case Else
                            Return False
                    End Select
                ' The four text kinds compare with one another regardless of Length or FillLength.
                Case ValueType.BigText, ValueType.Code, ValueType.Text, ValueType.TextConst
                    Select Case value2.ValueType
                        Case ValueType.Code, ValueType.Text, ValueType.BigText, ValueType.TextConst
                            Return True
                        Case Else
                            Return False
                    End Select
                ' The numeric kinds, Duration and Byte compare with each kind in this same group
                ' and with nothing else.
                Case ValueType.BigInteger, ValueType.Decimal, ValueType.Duration, ValueType.Integer, ValueType.Option, ValueType.Byte, ValueType.Number
                    Select Case value2.ValueType
                        Case ValueType.Integer, ValueType.Number, ValueType.Decimal, ValueType.BigInteger, ValueType.Option, ValueType.Duration, ValueType.Byte
                            Return True
                        Case Else
                            Return False
                    End Select
                ' Every other receiver kind, such as Unknown, Error, Record or Array, is not
                ' comparable with anything.
                Case Else
                    Return False
            End Select
        End Function

        ''' <summary>
        ''' Decides whether Me's type converts to value2's type. Some target kinds accept any source
        ''' and return True at once; otherwise Me's kind picks a rule. Source kinds without a Case
        ''' fall to a final test that requires the same kind and, when both object numbers are set,
        ''' the same ObjectNo.
        ''' </summary>
        Public Function CanConvertTo(value2 As Value) As Boolean
            ' Value, Variant, Unknown and DotNet targets accept every source kind, so they are
            ' checked before the source kind is examined.
            If (value2.ValueType = ValueType.Value) Or (value2.ValueType = ValueType.Variant) Or (value2.ValueType = ValueType.Unknown) Or (value2.ValueType = ValueType.DotNet) Then Return True
            Select Case ValueType
                ' Integer-like sources convert to the numeric kinds listed here, to Char, to
                ' Duration and to ObjectType.
                Case ValueType.BigInteger, ValueType.Integer, ValueType.Option, ValueType.Byte, ValueType.ObjectType
                    Return (value2.ValueType = ValueType.Integer) Or (value2.ValueType = ValueType.Decimal) Or (value2.ValueType = ValueType.Option) Or (value2.ValueType = ValueType.Number) Or (value2.ValueType = ValueType.BigInteger) Or (value2.ValueType = ValueType.Char) Or (value2.ValueType = ValueType.Duration) Or (value2.ValueType = ValueType.ObjectType)
                ' Text-like sources and GUID convert to any text kind or to GUID. Length is not
                ' compared here.
                Case ValueType.BigText, ValueType.Code, ValueType.GUID, ValueType.Text
                    Return (value2.ValueType = ValueType.Code) Or (value2.ValueType = ValueType.Text) Or (value2.ValueType = ValueType.TextConst) Or (value2.ValueType = ValueType.GUID) Or (value2.ValueType = ValueType.BigText)
                ' A Char converts to the listed integer and decimal kinds and to Byte, or to a
                ' Text whose declared Length is exactly 1. Any other target returns False without
                ' reaching the final test.
                Case ValueType.Char
                    Select Case value2.ValueType
                        Case ValueType.Char, ValueType.Integer, ValueType.BigInteger, ValueType.Option, ValueType.Number, ValueType.Decimal, ValueType.Byte
                            Return True
                        Case ValueType.Text
                            Return (value2.Length = 1)
                    End Select
                    Return False
                ' A DateFormula converts to another DateFormula or to Text, Code or TextConst.
                Case ValueType.DateFormula
                    Return (value2.ValueType = ValueType.DateFormula) Or (value2.ValueType = ValueType.Text) Or (value2.ValueType = ValueType.Code) Or (value2.ValueType = ValueType.TextConst)
                Case ValueType.Decimal
                    Return (value2.ValueType = ValueType.Decimal) Or (value2.ValueType = ValueType.Integer) Or (value2.ValueType = ValueType.Number) Or (value2.ValueType = ValueType.Option) Or (value2.ValueType = ValueType.Byte)
                ' DotNet, Variant and, below, Value and Error sources convert to any target kind.
                Case ValueType.DotNet, ValueType.Variant
                    Return True
                ' A Duration converts only to Duration, Integer, Number or BigInteger.
                Case ValueType.Duration
                    Return (value2.ValueType = ValueType.Duration) Or (value2.ValueType = ValueType.Integer) Or (value2.ValueType = ValueType.Number) Or (value2.ValueType = ValueType.BigInteger)
                Case ValueType.Value, ValueType.Error
                    Return True
                Case ValueType.Number
                    Return (value2.ValueType = ValueType.Decimal) Or (value2.ValueType = ValueType.Integer) Or (value2.ValueType = ValueType.Number) Or (value2.ValueType = ValueType.Option) Or (value2.ValueType = ValueType.Duration) Or (value2.ValueType = ValueType.Byte)
                ' An array source converts whenever the target has Dimensions set, whatever the
                ' target's kind or number of dimensions. A target whose Dimensions is Nothing is a
                ' scalar and gives False.
                Case ValueType.Array
                    If IsNothing(value2.Dimensions) Then Return False
                    Return True
                ' A Record converts only to a Record or a RecordRef.
                Case ValueType.Record
                    Return (value2.ValueType = ValueType.Record) Or (value2.ValueType = ValueType.RecordRef)
            End Select
            ' Reached only for source kinds with no Case above, such as Boolean or Date. Two
            ' nonzero object numbers must match, and 0 on either side counts as unspecified:
            ' ObjectNo 18 against 27 gives False, while 18 against 0 goes on to the kind test.
            If (ObjectNo <> value2.ObjectNo) AndAlso ((Not ObjectNo = 0) And (Not value2.ObjectNo = 0)) Then Return False
            Return (ValueType = value2.ValueType)
        End Function

        ''' <summary>
        ''' Reports whether content of value2's FillLength would exceed Me's declared Length. If
        ''' either number is 0 nothing is known and the answer is False. With Length 20, a
        ''' FillLength of 25 gives True and a FillLength of 20 gives False.
        ''' </summary>
        Public Function CausesOverflow(value2 As Value) As Boolean
            If (Length > 0) And (value2.FillLength > 0) Then Return (value2.FillLength > Length)
            Return False
        End Function

        ''' <summary>
        ''' Copies every property into a new descriptor. Dimensions gets its own new collection, so
        ''' RemoveDimension can shorten the copy without touching the original list.
        ''' </summary>
        Public Function Clone() As Value
            Dim value As New Value(ValueType)
            value.Length = Length
            value.FillLength = FillLength
            value.ObjectNo = ObjectNo
            ' A Nothing Dimensions stays Nothing in the copy, which keeps the copy a scalar.
            If Not IsNothing(Dimensions) Then
                value.Dimensions = New Collection(Of Integer)()
                For Each dimension As Integer In Dimensions
                    value.Dimensions.Add(dimension)
                Next
            End If
            Return value
        End Function

        ''' <summary>
        ''' Checks constant indexes used on an array against its declared sizes. Each entry of
        ''' fixedIntegers lines up with the dimension in the same position, and a Nothing entry is
        ''' skipped. With Dimensions {10, 5}, the indexes {3, Nothing} and {3} pass, {0} fails for
        ''' being below 1 and {3, 6} fails for being above 5.
        ''' </summary>
        Public Function TestDimensions(fixedIntegers As Collection(Of Integer?)) As Boolean
            ' A scalar cannot be indexed, so any index list fails; fixedIntegers is not read in
            ' that case.
            If IsNothing(Dimensions) Then Return False
            ' More indexes than declared dimensions fail. This also keeps num within the range of
            ' Dimensions in the loop, and it requires fixedIntegers to be set.
            If (fixedIntegers.Count > Dimensions.Count) Then Return False
            Dim num As Integer = 0
            For Each fixedInteger As Integer? In fixedIntegers
                If Not IsNothing(fixedInteger) Then
                    ' Index positions start at 1, so 0 or a negative constant is rejected.
                    If fixedInteger < 1 Then Return False
                    If fixedInteger > Me.Dimensions(num) Then Return False
                End If
                ' num also advances for Nothing entries, which keeps later positions aligned with
                ' their dimensions.
                num += 1
            Next
            Return True
        End Function

        ''' <summary>
        ''' Gives the type that one level of indexing yields. For an array, the first declared
        ''' dimension is dropped from a copy: {10, 5} becomes {5}, and {5} becomes a scalar whose
        ''' Dimensions is Nothing. Kind, Length, FillLength and ObjectNo carry over to the element.
        ''' </summary>
        Public Function RemoveDimension() As Value
            Dim value As Value
            If IsNothing(Dimensions) Then
                ' Indexing a Text, Code or BigText scalar yields a single Char with no length.
                ' TextConst and all other scalar kinds return Nothing, which callers must handle.
                If (ValueType = ValueType.Text) Or (ValueType = ValueType.Code) Or (ValueType = ValueType.BigText) Then
                    Return New Value(ValueType.Char)
                End If
                Return Nothing
            End If
            ' Works on a clone so that the array's own descriptor keeps all its dimensions.
            value = Clone()
            ' Setting Dimensions to Nothing rather than leaving an empty collection makes the
            ' element a scalar: NoOfDimensions reports 0 and TestDimensions rejects it.
            If (value.Dimensions.Count = 1) Then
                value.Dimensions = Nothing
            Else
                value.Dimensions.RemoveAt(0)
            End If
            Return value
        End Function

        ''' <summary>
        ''' Parses a comma-separated list of sizes into Dimensions and replaces any earlier list.
        ''' Pieces are cut between commas with the one-based Mid, and pieces that IsNumeric rejects
        ''' are skipped without error. For 10,5 the comma at position 3 gives Mid from 1 for 2
        ''' characters, which is 10; lastSeparator becomes 3, and the piece after the loop is Mid
        ''' from 4, which is 5, so Dimensions is {10, 5}.
        ''' </summary>
        Public Sub AddDimensions(dimensionString As String)
            ' Position of the most recent comma. It starts at 0, so the first piece begins at
            ' position 1.
            Dim lastSeparator As Integer
            ' An empty string, or Nothing, which VB compares as equal to it, sets Dimensions to
            ' Nothing and so marks a scalar.
            If dimensionString <> "" Then
                Dimensions = New Collection(Of Integer)()
                Dim s As String
                For num As Integer = 1 To Len(dimensionString)
                    If Mid(dimensionString, num, 1) = "," Then
                        s = Mid(dimensionString, lastSeparator + 1, num - 1 - lastSeparator)
                        ' If no piece is numeric, Dimensions ends up as an empty collection rather
                        ' than Nothing.
                        If IsNumeric(s) Then Dimensions.Add(CInt(s))
                        lastSeparator = num
                    End If
                Next
                ' Takes the text after the last comma, or the whole string when there is no comma,
                ' so a single size such as 7 also yields one dimension.
                s = Mid(dimensionString, lastSeparator + 1)
                If IsNumeric(s) Then Dimensions.Add(CInt(s))
            Else
                Dimensions = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Without an object number, returns the kind's name. Otherwise it returns the name that
        ''' ReferenceManager.GetObjectName gives for the kind and number. If that name is empty, it
        ''' falls back to the kind with the number in parentheses, such as Record(18).
        ''' </summary>
        Public Function TypeString() As String
            Dim valueTypeString As String

            If (ObjectNo = 0) Then Return ValueType.ToString()

            ' Concatenating with an empty string turns a Nothing result into an empty string, so
            ' one comparison covers both a missing name and an empty name.
            valueTypeString = RalvaRel.Navgate.Parsing.References.ReferenceManager.GetObjectName(CInt(ValueType), ObjectNo) & ""
            If valueTypeString <> "" Then Return valueTypeString

            Return String.Format("{0}({1})", ValueType, ObjectNo)
        End Function

        ''' <summary>
        ''' Returns 0 for a scalar whose Dimensions is Nothing; an empty collection also gives 0.
        ''' </summary>
        Public Function NoOfDimensions() As Integer
            If (Dimensions Is Nothing) Then Return 0
            Return Dimensions.Count
        End Function

        ''' <summary>
        ''' Declared array sizes in order. The entry at index 0 is the one the first indexing
        ''' removes, and Nothing marks a scalar.
        ''' </summary>
        Public Property Dimensions As Collection(Of Integer)
        Public Property ValueType As ValueType
        ''' <summary>
        ''' Declared maximum length, where 0 means none. ToString, CausesOverflow and the
        ''' single-character Text checks in -, ComparableTo and CanConvertTo read it.
        ''' </summary>
        Public Property Length As Integer
        ''' <summary>
        ''' Length of the content known to go into the value, where 0 means unknown. The + operator
        ''' sums it for concatenated text, and CausesOverflow compares it with a target's Length.
        ''' </summary>
        Public Property FillLength As Integer

        ''' <summary>
        ''' Number of a referenced object, where 0 means none. With 0, TypeString prints only the
        ''' kind, and CanConvertTo's final test accepts any object number on the other side.
        ''' </summary>
        Public Property ObjectNo As Integer
    End Class


End Namespace
