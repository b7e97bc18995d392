' Holds one editable caption: a language code, which is stored in upper case, and a caption text.
' Caption() returns Nothing when the code is neither "@@@" nor "___" and is not a name defined in
' the Language enum. The owning list uses that Nothing to leave the row out.
Namespace Dialogs.Classes
    Public NotInheritable Class DialogCaption
        Public Sub New()
        End Sub
        Public Sub New(ByVal caption As Parsing.CALObject.Caption)
            LanguageCode = caption.LanguageCode
            Value = caption.Value
        End Sub
        Public Function Caption() As Parsing.CALObject.Caption
            ' The two marker codes skip the enum check.
            If LanguageCode <> "@@@" And LanguageCode <> "___" Then
                ' Enum.IsDefined compares the string with member names case-sensitively, hence
                ' ToUpper. A code typed as "abc" is checked as "ABC".
                If Parsing.CALObject.Language.IsDefined(GetType(Parsing.CALObject.Language), LanguageCode.ToUpper) = False Then
                    Return Nothing
                End If
            End If
            Dim result As New Parsing.CALObject.Caption
            result.LanguageCode = LanguageCode
            result.Value = Value
            Return result
        End Function
        Private _languageCode As String
        Public Property LanguageCode As String
            Get
                Return _languageCode
            End Get
            Set(value As String)
                ' Upper-casing on set means later comparisons and the saved caption always see the
                ' upper-case code.
                _languageCode = UCase(value)
            End Set
        End Property
        Public Property Value As String
    End Class
End Namespace
