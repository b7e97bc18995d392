' Holds a page number property. It reads the number from Text when Text starts with a fixed
' four-character prefix and writes it back in a fixed format. The number drives reference
' collection, parser errors and validity, and ReferenceManager's cached pages decide whether it is
' valid. The property grid shows the page name and accepts either a name or a number, rebuilding
' Text after a successful set.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports RalvaRel.Navgate.Parsing.CALObject
Imports RalvaRel.Navgate.Parsing.CALObject.Properties
Imports RalvaRel.Navgate.Parsing.Compiler.Tokens
Imports RalvaRel.Navgate.Parsing.Identification
Imports RalvaRel.Navgate.Parsing.Parsing
Imports RalvaRel.Navgate.Parsing.References

Partial Friend NotInheritable Class PageNoProperty
 Inherits PropertyBase

  Private pageNumber As Integer

 Friend Overrides Sub ParseText()
    If Left(Text, 4) = "o^XZ" Then
      ' TryParse sets PageNo to 0 when the remainder is not an integer; without the prefix, PageNo
      ' is left as it was.
      Integer.TryParse(Mid(Text, 5), PageNo)
    End If
  End Sub

 Friend Overrides Sub RebuildText()
    ' A zero page number leaves Text unchanged.
    If PageNo <> 0 Then
      Me.Text = String.Format("o^XZD" & ChrW(15) & "B", Me.PageNo)
    End If
  End Sub

 Friend Overrides Sub GetReferences(ByVal existingReferences As StringCollection, ByVal references As Collection(Of Reference))
    ' With no number, the reference is saved from the raw Text with object number 0; otherwise it
    ' is saved by number with empty text.
    If PageNo = 0 Then
      SaveReference(existingReferences, references, ObjectType.Page, 0, Text, True)
      Return
    End If
    SaveReference(existingReferences, references, ObjectType.Page, Me.PageNo, "", True)
  End Sub

 Friend Overrides Sub Parse(ByVal parser As Parser)
    Dim token As IToken = PlaceholderScope.AddIdentificationToken(parser.IdentificationTokens, ValueRange, CStr(PageNo))
    ' An error is added both when the token cannot be bound as a page number and when it binds but
    ' Valid fails.
    If Identifier.TryBindObjectNumber(ObjectType.Page, token) Then
      If Not Me.Valid() Then
        parser.AddError(token, ErrorMessage)
      End If
    Else
      parser.AddError(token, ErrorMessage)
    End If
  End Sub

 Protected Overrides Function Valid() As Boolean
    ' Zero is never valid; a nonzero number is valid only if ReferenceManager has that page
    ' cached.
    If PageNo <> 0 Then
      If Not ReferenceManager.HasCachedObject(ObjectType.Page, PageNo) Then
        Return False
      End If
      Return True
    End If
    Return False
  End Function

 Friend Overrides ReadOnly Property ErrorMessage() As String
    Get
      Return "o^XZ" & ChrW(31) & "QPK" & ChrW(31) & "YPJQ[" & ChrW(17)
    End Get
  End Property

 Friend Overrides Function ValidPropertyGridValue(ByVal propertyValue As Object) As Boolean
    ' Nothing is accepted; otherwise the value passes as a known page name or as an integer naming
    ' a cached page.
    If IsNothing(propertyValue) Then
      Return True
    End If
    If ReferenceManager.ObjectNoOfInputName(ObjectType.Page, propertyValue.ToString()) <> 0 Then
      Return True
    End If
    Dim number As Integer
    If Not Integer.TryParse(propertyValue.ToString(), number) Then
      Return False
    End If
    Return ReferenceManager.HasCachedObject(ObjectType.Page, number)
  End Function

 Friend Overrides Property PropertyGridValue() As Object
    Get
      Return ReferenceManager.GetObjectName(ObjectType.Page, Me.PageNo)
    End Get
    Set(ByVal value As Object)
      Dim objectNo As Integer = ReferenceManager.ObjectNoOfInputName(ObjectType.Page, CStr(value))
      ' A name lookup of 0 falls back to the numeric value; if that is also 0 or not numeric,
      ' PageNo and Text stay unchanged. For example, value 21 with no matching name sets PageNo to
      ' 21 without checking the cache.
      If objectNo = 0 Then
        If IsNumeric(value) Then
          objectNo = CInt(value)
        End If
      End If
      If objectNo <> 0 Then
        PageNo = objectNo
        RebuildText()
      End If
    End Set
  End Property

End Class
