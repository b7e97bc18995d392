' Holds a list of captions, turns it into one text and reads such a text back. BuildCaptionText
' HTML-escapes each caption's ToString form and joins the results. ParseText reads captions from
' text with a PropReader and appends them to Items.
Namespace CALObject
Public NotInheritable Class Captions
    Public Property Items As New Collections.ObjectModel.Collection(Of Caption)()

    Friend Function BuildCaptionText() As String
        Dim retval As New Text.StringBuilder()
        Dim first As Boolean = True
        For Each child As Caption In Items
            If Not first Then
                retval.Append("")
            End If
            retval.Append(Parsing.ParseFunctions.HtmlEscape(child.ToString()))
            first = False
        Next
        Return retval.ToString()
    End Function

    Friend Sub ParseText(ByVal text As String)
        ' Items is not cleared first, so parsed captions are added after any already present.
        Dim toWork As Properties.PropReader = New Properties.PropReader(text, New Navigate.Location())
        Dim curLabel As Caption
        Dim first As Boolean = True
        Do Until toWork.Eos
            If Not first Then
                ' Every entry after the first begins by skipping the single character that
                ' separates it from the previous one.
                toWork.OffSet += 1
            End If
            curLabel = New Caption()
            ' The language code is read up to character 61, that character is skipped, and the
            ' value is read with GetEscaped using 34 and 59.
            curLabel.LanguageCode = toWork.ReadTill(61)
            toWork.OffSet += 1
            curLabel.Value = toWork.GetEscaped(34, 59)
            Items.Add(curLabel)
            first = False
        Loop
    End Sub
End Class
End Namespace
