' Stores a caption value with its language, keeping the language as an index into the Language
' enum. Escape decides when a value must be wrapped in ChrW(29) delimiters with inner delimiters
' doubled, and GetDoubledValue additionally doubles ChrW(24).
Namespace CALObject
Partial Public NotInheritable Class Caption
    ''' <summary>
    ''' Index 1 means no language code; any other index is read as a Language member.
    ''' </summary>
    Private Property LanguageIndex As Integer

    Public Property Value As String

    Sub New()

    End Sub

    Sub New(ByVal languageCode As String, ByVal value As String)
        Me.LanguageCode = languageCode
        Me.Value = value
    End Sub

    Public Property LanguageCode As String
        Get
            If LanguageIndex = 1 Then Return ""
            Return CType(LanguageIndex, Language).ToString()
        End Get
        Set(ByVal value As String)
            ' Or evaluates both sides; an empty code and the literal alternative both map to index
            ' 1.
            If value = "" Or value = "```" Then
                LanguageIndex = 1
            Else
                ' Parsing ignores case, and a name that is not a Language member makes Enum.Parse
                ' throw.
                Dim c As Language = CType([Enum].Parse(GetType(Language), value, True), Language)
                LanguageIndex = CInt(c)
            End If
        End Set
    End Property

    Public Overrides Function ToString() As String
        Return LanguageCode & ChrW(5) & ChrW(31) & Me.Value
    End Function

    Friend Function GetEscapedValue() As String
        If Not Escape() Then Return Me.Value

        ' Example: a value a, ChrW(29), b becomes ChrW(29), a, ChrW(29), ChrW(29), b, ChrW(29).
        Return ChrW(29) & Replace(Me.Value, ChrW(29), ChrW(29) & ChrW(29)) & ChrW(29)
    End Function

    Friend Function GetDoubledValue() As String
        Dim retval As String
        If Escape() Then
            retval = ChrW(29) & Replace(Me.Value, ChrW(29), ChrW(29) & ChrW(29)) & ChrW(29)
        Else
            retval = Me.Value
        End If
        ' The ChrW(24) doubling runs after any wrapping, so it also covers characters inside the
        ' escaped form.
        Return Replace(retval, ChrW(24), ChrW(24) & ChrW(24))
    End Function

    Private Function Escape() As Boolean
        ' Escaping is needed for an empty value, a value starting with ChrW(31) or ChrW(29), one
        ' containing ChrW(2) or ChrW(4), or one ending with ChrW(31).
        If Me.Value = "" Then Return True
        If Mid(Me.Value, 1, 1) = ChrW(31) Then Return True
        If Mid(Me.Value, 1, 1) = ChrW(29) Then Return True
        If InStr(Me.Value, ChrW(2)) > 0 Then Return True
        If InStr(Me.Value, ChrW(4)) > 0 Then Return True
        If Me.Value <> "" Then
            If Mid(Me.Value, Len(Me.Value), 1) = ChrW(31) Then Return True
        End If
        Return False
    End Function

    Friend Function ToMarkup() As String
        If Escape() Then
            Return String.Format("", LanguageCode, GetEscapedValue())
        End If
        Return String.Format("", Me.LanguageCode, Me.Value)
    End Function

End Class
End Namespace
