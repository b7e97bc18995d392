' Reads one property's text as bytes and advances a byte offset through it, keeping a line number
' and line start so any position can be reported as a Location shifted by the property's start.
' Callers skip whitespace with GotoFirstCharacter or GotoNextCharacter, then take values with
' Read, ReadTill or GetEscaped. GetEscaped reads a quoted value when the escape character is at
' the offset, and unquoted text otherwise. Line tracking happens only in the OffSet setter when
' the offset moves forward, so every read goes through that setter. BaMid cuts strings from the
' bytes with the same encoding that produced them.
Imports RalvaRel.Navgate.Parsing.Extensions
Imports RalvaRel.Navgate.Parsing.Navigate

Namespace CALObject.Properties
Public NotInheritable Class PropReader

	Private _CALCode As Byte()
	Private _codeLength As Integer

	Private Property CALCode As Byte()
		Get
			Return _CALCode
		End Get
		Set(value As Byte())
			_CALCode = value
		End Set
	End Property

	Private Property CodeLength As Integer
		Get
			Return _codeLength
		End Get
		Set
			_codeLength = Value
		End Set
	End Property

	Private Property StartLocation As Location
		Get
			Return _startlocation
		End Get
		Set
			_startlocation = Value
		End Set
	End Property

	Private Property CurrentLocation As Location
		Get
			Return _currentlocation
		End Get
		Set
			_currentlocation = Value
		End Set
	End Property

	Dim _startlocation As Location
	Dim _currentlocation As New Location(New Position(0, 0), 0)

	Sub New(text As String, startlocation2 As Location)

		Me.CALCode = ByteReaders.Encoding.GetBytes(text)
		Me.CodeLength = Me.CALCode.Length
		' A property added in the grid has no start yet: its locations count from the start of its text.
		Me.StartLocation = If(startlocation2, New Location)

	End Sub

	' Information from the reader.
	Private Property Line As Integer

	Public ReadOnly Property Eos As Boolean
		Get
			Return Me.OffSet >= Me.CodeLength
		End Get
	End Property

	Private _offset As Integer
	Public Property OffSet As Integer
		Get
			Return _offset
		End Get
		Set(value As Integer)

			' Moving backward or staying put only sets the offset, while Line and LineOffSet are
			' not rewound, so a later Location keeps the line count reached before.
			If value <= Me._offset Then
				Me._offset = value
				Return
			End If

			While value > Me._offset

				'Line change 1.
				If Me.CALCode(Me._offset) = 13 Then

					If Me._offset + 1 < Me.CodeLength AndAlso Me.CALCode(Me._offset + 1) = 10 Then
						Me.LineOffSet = Me._offset + 2
					Else
						Me.LineOffSet = Me._offset + 1
					End If

					Me.Line += 1

				'Line change 2
				ElseIf Me.CALCode(Me._offset) = 10 AndAlso Me._offset > 0 AndAlso Me.CALCode(Me._offset - 1) <> 13 Then
					Me.LineOffSet = Me._offset + 1
					Me.Line += 1
				End If

				Me._offset += 1

			End While


		End Set
	End Property

	Private Property LineOffSet As Integer
	Private ReadOnly Property Character As Integer
		Get
			Return Me.OffSet - Me.LineOffSet
		End Get
	End Property

	Private ReadOnly Property Position As Position
		Get
			Return New Position(Me.Line, Me.Character)
		End Get
	End Property

	Public ReadOnly Property Location As Location
		Get
			' Adds StartLocation so the result is measured from the object's start, not just this
			' property's text, and keeps the value in CurrentLocation.
			Me.CurrentLocation = New Location(Me.Position, Me.OffSet) + Me.StartLocation
			Return Me.CurrentLocation
		End Get
	End Property

	''' <summary>
	''' On the escape character, the opening quote is skipped and ReadQuoted runs to the closing
	''' single quote; otherwise the text up to stopCharacter is returned with that character left
	''' unconsumed.
	''' </summary>
	Public Function GetEscaped(escapeCharacter As Integer, stopCharacter As Integer) As String

		Dim result = ""

		If Me.IsAt({escapeCharacter}) Then
			Me.OffSet += 1
			result = Me.ReadQuoted(escapeCharacter)
		Else
			result = Me.ReadTill(stopCharacter)
		End If

		Return result

	End Function

	''' <summary>
	''' Same as the one-stop form, but the unquoted read stops at either character.
	''' </summary>
	Public Function GetEscaped(escapeCharacter As Integer, stopCharacter As Integer, stopCharacter2 As Integer) As String

		Dim result = ""

		If Me.IsAt({escapeCharacter}) Then
			Me.OffSet += 1
			result = Me.ReadQuoted(escapeCharacter)
		Else
			result = Me.ReadTill(stopCharacter, stopCharacter2)
		End If

		Return result

	End Function

	Public Function GetEscaped(escapeCharacter As Integer, stopCharacter As Integer, stopCharacter2 As Integer, stopcharacter3 As Integer) As String

		Dim result = ""

		If Me.IsAt({escapeCharacter}) Then
			Me.OffSet += 1
			result = Me.ReadQuoted(escapeCharacter)
		Else
			result = Me.ReadTill(stopCharacter, stopCharacter2, stopcharacter3)
		End If

		Return result

	End Function

	Private Function IsAt(ByRef characters As Integer()) As Boolean

		If Me.Eos Then Return False
		' The current byte widens to Integer for the comparison; at end of text this returns
		' False, which ends every whitespace-skipping loop.
		Return characters.Contains(Me.CALCode(Me.OffSet))

	End Function


	Private Function IsAt(ByRef e As Integer, ByRef o As Integer) As Boolean
		Return IsAt({e}) Or IsAt({o})
	End Function

	Private Function IsAt(ByRef e As Integer, ByRef o As Integer, ByRef s As Integer) As Boolean
		Return IsAt({e}) Or IsAt({o}) Or IsAt({s})
	End Function

	Private Function IsSingleAt(ByRef e As Integer) As Boolean

		If Me.Eos Then Return False
		' At the last byte there is no following byte to check, so one match is enough.
		If Me.OffSet + 1 = Me.CodeLength Then Return Me.CALCode(Me.OffSet) = e

		' A doubled character, such as "" inside a quoted value, is not single and so does not end
		' the value.
		Return Me.CALCode(Me.OffSet) = e And Not Me.CALCode(Me.OffSet + 1) = e

	End Function


	Public Sub GotoFirstCharacter()

		While Me.IsAt({13}) Or Me.IsAt({10}) Or Me.IsAt({32})
			Me.OffSet += 1
			If Me.Eos Then Return
		End While

	End Sub

	Public Sub GotoNextCharacter()

		' Always steps over the current byte first, then over CR, LF and spaces.
		Me.OffSet += 1

		While Me.IsAt({13}) Or Me.IsAt({10}) Or Me.IsAt({32})
			Me.OffSet += 1
		End While

	End Sub

	''' <summary>
	''' Consumes the stop character but leaves it out of the result; for example, "ab;c" with ';'
	''' from 0 returns "ab" with the offset at 3. Without a stop character, it returns the rest.
	''' </summary>
	Public Function Read(ByRef stopCharacter As Integer) As String

		Dim cp As Integer = Me.OffSet

		While Not Me.IsAt({stopCharacter})
			If Me.Eos Then Return Me.BaMid(cp, Me.OffSet - cp)
			Me.OffSet += 1
		End While

		Me.OffSet += 1

		Return Me.BaMid(cp, Me.OffSet - cp - 1)

	End Function

	Public Function ReadQuoted(ByRef stopCharacter As Integer) As String

		Dim cp As Integer = Me.OffSet

		' Doubled stop characters are stepped over two at a time and then collapsed to one; for
		' example, a""b" returns a"b.
		While Not Me.IsSingleAt(stopCharacter)
			If Me.Eos Then Return Replace(Me.BaMid(cp, Me.OffSet - cp), stopCharacter.AsChar & stopCharacter.AsChar, stopCharacter.AsChar)
			If Me.IsAt({stopCharacter}) Then
				Me.OffSet += 2
			Else
				Me.OffSet += 1
			End If
		End While

		Me.OffSet += 1

		Return Replace(Me.BaMid(cp, Me.OffSet - cp - 1), stopCharacter.AsChar & stopCharacter.AsChar, stopCharacter.AsChar)

	End Function

	''' <summary>
	''' Unlike Read, this leaves the offset on the stop character.
	''' </summary>
	Public Function ReadTill(ByRef stopCharacter As Integer) As String

		Dim cp As Integer = Me.OffSet

		While Not Me.Eos
			If Me.IsAt({stopCharacter}) Then Exit While
			Me.OffSet += 1
		End While


		Return Me.BaMid(cp, Me.OffSet - cp)

	End Function

	Private Function ReadTill(ByRef stopCharacter As Integer, ByRef stopCharacter2 As Integer) As String

		Dim cp As Integer = Me.OffSet

		While Not Me.Eos
			If Me.IsAt(stopCharacter, stopCharacter2) Then Exit While
			Me.OffSet += 1
		End While


		Return Me.BaMid(cp, Me.OffSet - cp)

	End Function

	Private Function ReadTill(ByRef stopCharacter As Integer, ByRef stopCharacter2 As Integer, ByRef stopcharacter3 As Integer) As String

		Dim cp As Integer = Me.OffSet

		While Not Me.Eos
			If Me.IsAt(stopCharacter, stopCharacter2, stopcharacter3) Then Exit While
			Me.OffSet += 1
		End While


		Return Me.BaMid(cp, Me.OffSet - cp)

	End Function

	Public Function ActiveCharacter() As String
		If Me.Eos Then
			Return ""
		End If

		Return CALCode(Me.OffSet).AsChar

	End Function

	Public Function BaMid(ByVal startPos As Integer, ByVal length As Integer) As String

		' A range running past the end gives an empty string instead of an exception.
		If startPos + length <= Me.CALCode.Length Then

			Return ByteReaders.Encoding.GetString(CALCode, startPos, length)

		Else

			Return ""

		End If

	End Function

End Class
End Namespace
