' Holds a table reference whose Text is a fixed five-character prefix followed by the table
' number. ParseText and RebuildText convert between Text and TableNo. GetReferences reports the
' table by number, or by Text when no number was read. Parse registers an identification token for
' the value and reports ErrorMessage when binding fails or Valid fails. The property-grid members
' let users pick a table by name, or by a number that is in the cache.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports RalvaRel.Navgate.Parsing.CALObject
Imports RalvaRel.Navgate.Parsing.CALObject.Properties
Imports RalvaRel.Navgate.Parsing.Compiler.Tokens
Imports RalvaRel.Navgate.Parsing.Identification
Imports RalvaRel.Navgate.Parsing.Parsing
Imports RalvaRel.Navgate.Parsing.References

Partial Friend NotInheritable Class TableReferenceProperty
    Inherits PropertyBase

    Private _TableNo As Int32

    Friend Overrides Sub ParseText()
        ' Text without the prefix leaves TableNo as it was. With the prefix, the number starts at
        ' character 6. TryParse writes back through the ByRef argument and stores 0 when the
        ' remainder is not an integer.
        If Left(Text, 5) = "k^]SZ" Then
            Integer.TryParse(Mid(Text, 6), TableNo)
        End If
    End Sub

    Friend Overrides Sub RebuildText()
        ' With TableNo 0, Text is left as it is, so an unresolved value is kept for GetReferences.
        If TableNo = 0 Then
            Exit Sub
        End If
        Me.Text = String.Format("k^]SZD" & ChrW(15) & "B", TableNo)
    End Sub

    Friend Overrides Sub GetReferences(ByVal existingReferences As StringCollection, ByVal references As Collection(Of Reference))
        ' With no number, the reference is saved by its raw Text instead of by number.
        If TableNo = 0 Then
            SaveReference(existingReferences, references, ObjectType.Table, 0, Text, False)
        Else
            SaveReference(existingReferences, references, ObjectType.Table, TableNo, "", False)
        End If
    End Sub

    Friend Overrides Sub Parse(ByVal parser As Parser)
        ' The token covers ValueRange and carries TableNo as its text, so an unparsed value
        ' becomes the token "0".
        Dim ValueToken As IToken = PlaceholderScope.AddIdentificationToken(parser.IdentificationTokens, ValueRange, CStr(TableNo))
        If Identifier.TryBindObjectNumber(ObjectType.Table, ValueToken) Then
            ' Binding alone is not enough. The table must also be nonzero and present in the
            ' ReferenceManager cache.
            If Valid() = False Then
                parser.AddError(ValueToken, ErrorMessage)
            End If
        Else
            parser.AddError(ValueToken, ErrorMessage)
        End If
    End Sub

    Protected Overrides Function Valid() As Boolean
        If TableNo = 0 Then
            Return False
        End If
        If ReferenceManager.HasCachedObject(ObjectType.Table, TableNo) = False Then
            Return False
        End If
        Return True
    End Function

    Friend Overrides ReadOnly Property ErrorMessage() As String
        Get
            Return "k^]SZ" & ChrW(31) & "QPK" & ChrW(31) & "YPJQ[" & ChrW(17)
        End Get
    End Property

    Friend Overrides Function ValidPropertyGridValue(ByVal propertyValue As Object) As Boolean
        If IsNothing(propertyValue) Then
            Return True
        End If
        If ReferenceManager.ObjectNoOfInputName(ObjectType.Table, propertyValue.ToString) <> 0 Then
            Return True
        End If
        Dim number As Int32
        If Integer.TryParse(propertyValue.ToString, number) Then
            Return ReferenceManager.HasCachedObject(ObjectType.Table, number)
        End If
        Return False
    End Function

    Friend Overrides Property PropertyGridValue() As Object
        Get
            Return ReferenceManager.GetObjectName(ObjectType.Table, TableNo)
        End Get
        Set(ByVal value As Object)
            ' Only names that resolve to a nonzero number are applied. Any other input leaves
            ' TableNo and Text unchanged.
            Dim NewTableNo As Int32 = ReferenceManager.ObjectNoOfInputName(ObjectType.Table, CStr(value))
            If NewTableNo <> 0 Then
                TableNo = NewTableNo
                RebuildText()
            End If
        End Set
    End Property
End Class
