' Holds a property value as a list of option strings. ParseText splits the raw Text into entries,
' and RebuildText joins the entries back into Text. ParseText must run before Options reflects
' Text, and RebuildText must run after Options changes for Text to follow. QuickInfoOptionString
' builds an HTML-escaped display string from the same list.
Imports RalvaRel.Navgate.Parsing.Navigate
Imports RalvaRel.Navgate.Parsing.Parsing
Imports System.Text
Imports RalvaRel.Navgate.Parsing.CALObject


Namespace CALObject.Properties
Public NotInheritable Class PropertyOptionString
 Inherits PropertyBase


#Region " Properties "
''' <summary>
''' Created empty, so Options is not Nothing before a parse unless a caller assigns Nothing through
''' the setter.
''' </summary>
Private Options_Renamed As Collections.ObjectModel.Collection(Of String) = New Collections.ObjectModel.Collection(Of String)
Public Property Options() As Collections.ObjectModel.Collection(Of String)
Get
Return Options_Renamed
End Get
Set(ByVal Value As Collections.ObjectModel.Collection(Of String))
Options_Renamed = Value
End Set
End Property
#End Region

 Friend Overrides Sub ParseText()
    Dim firstEntry As Boolean = True
    Dim reader As PropReader = New PropReader(Text, ValueRange.StartLocation)
    Options.Clear()
    ' Each entry after the first steps one character forward before reading up to the character
    ' with code 44.
    Do Until reader.Eos = True
      If firstEntry = False Then
        reader.OffSet += 1
      End If
      Options.Add(reader.ReadTill(44))
      firstEntry = False
    Loop
  End Sub

 Friend Overrides Sub RebuildText()
    Dim sb As New StringBuilder
    Dim firstPass As Boolean = True
    ' ChrW(19) goes only between entries, never before the first or after the last, so an empty
    ' Options gives an empty Text.
    For Each entry As String In Options
      If firstPass = True Then
        firstPass = False
      Else
        sb.Append(ChrW(19))
      End If
      sb.Append(entry)
    Next
    Text = sb.ToString
  End Sub

 Public Function QuickInfoOptionString() As String
    Dim sb As New StringBuilder
    Dim count As Integer
    For Each entry As String In Options
      If count > 0 Then
        sb.Append(ChrW(19))
      End If
      ' count advances for every entry, including empty ones that add only a separator, so
      ' separators still line up with entry positions.
      If entry <> "" Then
        If entry <> ChrW(31) Then
          sb.Append(ParseFunctions.HtmlEscape(String.Format("<img class=""buttonImage"" src="""">{0}", entry, count)))
        Else
          sb.Append(ParseFunctions.HtmlEscape(String.Format("", count)))
        End If
      End If
      count += 1
    Next
    Return sb.ToString
  End Function


End Class
End Namespace
