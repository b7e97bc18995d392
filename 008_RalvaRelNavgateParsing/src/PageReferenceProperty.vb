' Holds a page reference that Text gives either as a prefixed number or as a name, and records in
' GivenByNumber which form was found.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports RalvaRel.Navgate.Parsing.CALObject
Imports RalvaRel.Navgate.Parsing.CALObject.Properties
Imports RalvaRel.Navgate.Parsing.References

Partial Friend NotInheritable Class PageReferenceProperty
 Inherits PropertyBase

  Private resolvedByNumber As Boolean
  Private pageNumber As Integer

 Friend Overrides Sub ParseText()
    If Left(Text, 4) = "o^XZ" Then
      ' GivenByNumber is only set here, never cleared, so it keeps its earlier value when Text has
      ' no prefix or no integer.
      If Integer.TryParse(Mid(Text, 5), PageNo) Then
        GivenByNumber = True
      End If
    End If
  End Sub

 Friend Overrides Sub GetReferences(ByVal existingReferences As StringCollection, ByVal references As Collection(Of Reference))
    If Not GivenByNumber Then
      SaveReference(existingReferences, references, ObjectType.Page, 0, Text, True)
      Return
    End If
    SaveReference(existingReferences, references, ObjectType.Page, PageNo, "", True)
  End Sub

 Protected Overrides Function Valid() As Boolean
    ' Name-form references are checked against the cache by the raw Text, and number-form ones by
    ' PageNo.
    If Not GivenByNumber Then
      Return ReferenceManager.HasCachedObject(ObjectType.Page, Text)
    End If
    Return ReferenceManager.HasCachedObject(ObjectType.Page, PageNo)
  End Function

 Friend Overrides ReadOnly Property ErrorMessage() As String
    Get
      Return "o^XZ" & ChrW(31) & "QPK" & ChrW(31) & "YPJQ[" & ChrW(17)
    End Get
  End Property

End Class
