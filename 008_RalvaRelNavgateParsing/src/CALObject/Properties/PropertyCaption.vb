' Reads, writes and edits a caption property: a Captions collection of language-code/value pairs.
' Read takes pairs from an ObjReader, either as a bracketed list or as one bare pair. Write and
' WriteCaptions emit the pairs back as code. ParseText and the PropertyGridValue setter rebuild
' the collection from text.
Imports System.Text
Imports RalvaRel.Navgate.Parsing.CALObject
Imports RalvaRel.Navgate.Parsing.Conversion

Namespace CALObject.Properties

Public NotInheritable Class PropertyCaption

	Inherits PropertyBase

	Public Property Captions As Captions

	Friend Overrides Sub Read(reader As ObjReader)

		' The collection is replaced on every read, so a property that starts at ";" ends up with
		' an empty collection.
		Captions = New Captions


		Dim ch As Byte = reader.ActiveCharacter()


		' Byte 91 is "[" and starts a list of pairs, each read up to "]" (byte 93); byte 59 is ";"
		' and means there are no captions.
		If ch = 91 Then

			reader.OffSet += 1
			Dim startPos As Int32 = reader.Character
			Dim first As Boolean = True


			Do

				If first = False Then

					reader.SkipLineEnding()
					' Each later pair starts on a new line, so the column is reset to the one just
					' after "[" before that pair is read.
					reader.Character = startPos
				End If

				Dim newCaption As New Caption
				reader.ReadAttribute(newCaption.LanguageCode, newCaption.Value, 93)
				Captions.Items.Add(newCaption)

				first = False

			Loop Until reader.ActiveCharacter() = 93

			reader.OffSet += 1

		ElseIf ch <> 59 Then

			Dim newCaption As New Caption
			' A bare pair, with no brackets, is read up to "}" (byte 125).
			reader.ReadAttribute(newCaption.LanguageCode, newCaption.Value, 125)
			Captions.Items.Add(newCaption)

		End If


	End Sub
	Friend Overrides Sub Write(codeBuilder As CodeBuilder, startPos As Int32, afterPromoted As Boolean, addSpaces As Boolean)


		If addSpaces = True Then
			codeBuilder.Code.Append(Space(startPos))

		End If


		codeBuilder.Code.Append(PropertyName & ObjCode.colSep)
		WriteCaptions(codeBuilder.Code, startPos)

		' A promoted property leaves the statement open, so no ";" is written after it.
		If afterPromoted = True Then
			Return
		End If

		codeBuilder.Code.AppendLine(";")


	End Sub

	Friend Overrides Sub ParseText()

		If Captions Is Nothing Then
			Captions = New Captions()
		End If


		Captions.ParseText(Text)


	End Sub


	Private Sub WriteCaptions(sb As StringBuilder, startPos As Int32)


		Dim first As Boolean = True
		Dim multiLine As Boolean

		' Brackets are written when there is more than one pair or when any value contains ";" or
		' "B".
		If Captions.Items.Count > 1 Then
			multiLine = True
		End If

		For Each c As Caption In Captions.Items

			If InStr(c.Value, ";") > 0 Then
				multiLine = True
			End If

			If InStr(c.Value, "B") > 0 Then
				multiLine = True
			End If
		Next


		If multiLine Then
			sb.Append("[")
		End If

		For Each c As Caption In Captions.Items

			If first = False Then

				sb.AppendLine(";")

				If multiLine Then
					' Continuation lines line up under the first pair, and the bracketed form
					' needs one extra column for "[". For example, startPos 4 with a 9-letter name
					' gives 15 spaces.
					sb.Append(Space(startPos + Len(PropertyName) + 2))
				Else
					sb.Append(Space(startPos + Len(PropertyName) + 1))
				End If

			End If

			sb.Append(c.LanguageCode & ObjCode.languageSep)
			sb.Append(c.GetEscapedValue())

			first = False
		Next


		If multiLine Then
			sb.Append("]")
		End If


	End Sub

	Friend Overrides Property PropertyGridValue As Object

		Get

			Dim sb As New StringBuilder

			If Captions IsNot Nothing Then
				Dim first = True

				For Each c As Caption In Captions.Items

					If first = False Then
						sb.Append(";")
					End If

					sb.Append(c.ToMarkup())

					first = False


				Next


			End If

			Return sb.ToString

		End Get

		Set(value As Object)

			Captions = New Captions()
			MyBase.PropertyGridValue = value

		End Set

	End Property


End Class

End Namespace
