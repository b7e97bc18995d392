#Region "Namespaces"

Imports System.Collections.ObjectModel
Imports ActiproSoftware.Text
Imports ActiproSoftware.Text.Parsing
Imports RalvaRel.Navgate.Parsing.Parsing

#End Region

Namespace Actipro

''' <summary>
''' The parse result stored on the document: the 008 parser run over one snapshot, with its
''' messages as parse errors.
''' </summary>
Public NotInheritable Class CALParseData
    Implements IParseData
    Implements IParseErrorProvider

#Region " Variables "

    Private ReadOnly _errors As New Collection(Of IParseError)

    Public Property Parser As Parser
    Public Property Snapshot As ITextSnapshot

#End Region

#Region " New "

    Sub New(ByVal document As CALEditorDocument)
        Me.New(document, document.CurrentSnapshot)
    End Sub

    ''' <summary>
    ''' Parses the snapshot's text (ANSI) with LF line breaks, as the editor counts offsets, so the
    ''' parser's offsets are offsets in the snapshot.
    ''' The messages carry the document's hash code and dock site, which the error list filters on.
    ''' </summary>
    Sub New(ByVal document As CALEditorDocument, ByVal snapshot As ITextSnapshot)
        Me.Snapshot = snapshot
        Me.Parser = New Parser()
        Me.Parser.DocumentId = document.GetHashCode()
        Me.Parser.DockSiteId = document.DockSiteId
        Me.Parser.CALCode = System.Text.Encoding.Default.GetBytes(snapshot.GetText(LineTerminator.Newline))
        Me.Parser.Parse()

        document.Objs = Me.Parser.Objs
        For Each message As CodeMessage In Me.Parser.CodeMessages.Messages
            _errors.Add(New CALParseError(message, snapshot))
        Next
    End Sub

#End Region

#Region " Errors "

    Public ReadOnly Property Errors As IEnumerable(Of IParseError) Implements IParseErrorProvider.Errors
        Get
            Return _errors
        End Get
    End Property

#End Region

#Region " OldOffset "

    ''' <summary>
    ''' Maps an offset in a newer snapshot back to the parsed snapshot.
    ''' </summary>
    Function OldOffset(ByVal currentSnapshot As ITextSnapshot, ByVal offset As Integer) As Integer
        Return CALFunctions.NewOffset(currentSnapshot, Me.Snapshot, offset)
    End Function

#End Region

#Region " ContainsObj "

    Function ContainsObj(ByVal objectType As Integer, ByVal objectNo As Integer) As Boolean
        If Me.Parser.Objs Is Nothing Then
            Return False
        End If
        For Each Obj In Me.Parser.Objs
            If Obj.ObjectType = objectType AndAlso Obj.ObjectNo = objectNo Then
                Return True
            End If
        Next
        Return False
    End Function

#End Region

End Class

End Namespace
