' Parses a permissions property into Permission records and writes them back; also defines
' PropertyLocation, a pair of integers holding a property id and a position. ParseText replaces
' the Permissions collection with a new one on every call, so any reference held to the old
' collection stops tracking it. Each record stores the range of Text it came from. RebuildText
' joins the records' own RebuildText output with ChrW(19).
Imports RalvaRel.Navgate.Parsing.Parsing
Imports RalvaRel.Navgate.Parsing.Compiler.Tokens
Imports RalvaRel.Navgate.Parsing.Navigate
Imports System.Text
Imports RalvaRel.Navgate.Parsing.CALObject

Namespace CALObject.Properties
Public NotInheritable Class PropertyPermissions
 Inherits PropertyBase

#Region " Properties "
Private Permissions_Renamed As Collections.ObjectModel.Collection(Of Permission) = New Collections.ObjectModel.Collection(Of Permission)
Public Property Permissions() As Collections.ObjectModel.Collection(Of Permission)
Get
Return Permissions_Renamed
End Get
Set(ByVal Value As Collections.ObjectModel.Collection(Of Permission))
Permissions_Renamed = Value
End Set
End Property
#End Region

 Friend Overrides Sub ParseText()

    Dim permission As Permission
    Dim reader As PropReader = New PropReader(Text, ValueRange.StartLocation)
    Permissions = New Collections.ObjectModel.Collection(Of Permission)

    Do Until reader.Eos = True

      permission = New Permission
      permission.Range.StartLocation = reader.Location

      ' Ten characters are skipped before the object number, which is read up to the character
      ' with code 61; CInt throws if that text is not numeric.
      reader.OffSet += 10
      Dim objectNoText As String = reader.Read(61)
      permission.ObjectNo = CInt(objectNoText)

      ' The four flag letters are tested only in this fixed order, and each consumes one character
      ' when present. A letter out of order is left unread and its flag stays False.
      If reader.ActiveCharacter = "M" Then
        permission.Read = True
        reader.OffSet += 1
      End If

      If reader.ActiveCharacter = "V" Then
        permission.Insert = True
        reader.OffSet += 1
      End If

      If reader.ActiveCharacter = "R" Then
        permission.Modify = True
        reader.OffSet += 1
      End If

      If reader.ActiveCharacter = "[" Then
        permission.Delete = True
        reader.OffSet += 1
      End If

      ' The range ends after the last flag letter read, before any following separator.
      permission.Range.EndLocation = reader.Location
      Permissions.Add(permission)

      ' After GotoFirstCharacter, one ChrW(19) at the current position is stepped over so the next
      ' record starts past the separator.
      reader.GotoFirstCharacter()
      If reader.ActiveCharacter = ChrW(19) Then reader.GotoNextCharacter()

    Loop


  End Sub

 Friend Overrides Sub RebuildText()

    Dim firstPass As Boolean = True
    Dim sb As New StringBuilder
    For Each permission As Permission In Permissions
      If firstPass = False Then
        sb.Append(ChrW(19))
      End If
      permission.RebuildText(sb)
      firstPass = False
    Next

    Me.Text = sb.ToString
  End Sub


End Class

End Namespace

Friend NotInheritable Class PropertyLocation
#Region "Properties"


  Public Property PropertyId As Integer

  Public Property Position As Integer

#End Region
End Class
