' Checks a key-combination property. Valid splits Text on ChrW(20) into entries. Each entry must
' be one of three modifier groups or the single key name. Each modifier group may appear at most
' once, and only one non-modifier entry may act as the key. Any failure stores one shared message
' that ErrorMessage returns.
Imports RalvaRel.Navgate.Parsing.CALObject.Properties

Friend NotInheritable Class KeyProperty
    Inherits PropertyBase

    Private _errorMessage As String
    Private _hasFirstModifier As Boolean
    Private _hasSecondModifier As Boolean
    Private _hasThirdModifier As Boolean
    Private _key As String

    Private Property Key() As String
        Get
            Return _key
        End Get
        Set(ByVal value As String)
            _key = value
        End Set
    End Property

    Protected Overrides Function Valid() As Boolean
        ' VB Split of an empty Text gives one empty entry, so empty Text fails the empty-entry
        ' check below.
        Dim Entries As String() = Split(Text, ChrW(20))
        ' Flags and Key are reset on every call, so a repeated validation does not see entries
        ' from an earlier run.
        _hasFirstModifier = False
        _hasSecondModifier = False
        _hasThirdModifier = False
        Key = Nothing
        For Each Entry As String In Entries
            If Entry = "" Then
                _errorMessage = "qPK" & ChrW(31) & "^" & ChrW(31) & "I^SV[" & ChrW(31) & "lWPMK|JKtZF" & ChrW(17)
                Return False
            End If
            ' Two spellings count as the same first modifier, so using both counts as a duplicate.
            If Entry = "|KMS" OrElse Entry = "lKMX" Then
                If _hasFirstModifier = True Then
                    _errorMessage = "qPK" & ChrW(31) & "^" & ChrW(31) & "I^SV[" & ChrW(31) & "lWPMK|JKtZF" & ChrW(17)
                    Return False
                End If
                _hasFirstModifier = True
            ElseIf Entry = "lWVYK" OrElse Entry = "xMPü" & ChrW(158) Then
                If _hasSecondModifier = True Then
                    _errorMessage = "qPK" & ChrW(31) & "^" & ChrW(31) & "I^SV[" & ChrW(31) & "lWPMK|JKtZF" & ChrW(17)
                    Return False
                End If
                _hasSecondModifier = True
            ElseIf Entry = "~SK" Then
                If _hasThirdModifier = True Then
                    _errorMessage = "qPK" & ChrW(31) & "^" & ChrW(31) & "I^SV[" & ChrW(31) & "lWPMK|JKtZF" & ChrW(17)
                    Return False
                End If
                _hasThirdModifier = True
            Else
                ' Any entry that is not a modifier is taken as the key. A second such entry fails,
                ' so entries "A", "B" are rejected at "B".
                If IsNothing(Key) = False Then
                    _errorMessage = "qPK" & ChrW(31) & "^" & ChrW(31) & "I^SV[" & ChrW(31) & "lWPMK|JKtZF" & ChrW(17)
                    Return False
                End If
                Key = Entry
            End If
        Next
        Return True
    End Function

    Friend Overrides ReadOnly Property ErrorMessage() As String
        Get
            Return _errorMessage
        End Get
    End Property
End Class
