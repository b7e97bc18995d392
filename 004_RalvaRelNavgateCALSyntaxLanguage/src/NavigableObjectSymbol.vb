' An entry in the navigation list for one object-tree node. The constructor picks an icon from the
' node's kind and shows the node's name as plain text. It also fixes the symbol's range and
' navigation target in the given snapshot. Node exposes the wrapped node so that a provider can
' list the members beneath it.
Imports ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt.Implementation
Imports RalvaRel.Navgate.Parsing.ObjectTree
Imports ActiproSoftware.Text

''' <summary>
''' Represents a navigable code symbol.
''' </summary>
Friend NotInheritable Class NavigableObjectSymbol
    Inherits NavigableSymbol

#Region " Fields "

    Private objectNode As ObjectNodeBase
    Private isDeclaration As Boolean
    Private symbolImage As ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt.Implementation.CommonImage
    Private description As String

#End Region

#Region " New "

    ''' <summary>
    ''' The symbol spans the node in the parsed snapshot and navigates to its start.
    ''' </summary>
    Public Sub New(ByVal node As ObjectNodeBase, ByVal snapshot As ITextSnapshot)
        Me.objectNode = node
        Me.isDeclaration = True
        Me.description = node.Name
        ' Any kind other than object, procedure, variable or property gets the structure icon.
        Select Case node.ObjectNodeType
            Case ObjectNodeType.Object
                Me.symbolImage = CommonImage.ClassPublic
            Case ObjectNodeType.Procedure
                Me.symbolImage = CommonImage.MethodPublic
            Case ObjectNodeType.Variable
                Me.symbolImage = CommonImage.FieldPublic
            Case ObjectNodeType.Property
                Me.symbolImage = CommonImage.PropertyPublic
            Case Else
                Me.symbolImage = CommonImage.StructurePublic
        End Select

        ' A missing start becomes 0, and a missing end falls back to the start, giving an empty
        ' range. A start of 120 with no end spans 120 to 120.
        Dim startOffset As Integer = node.StartOffset.GetValueOrDefault()
        Me.ContentProvider = New PlainTextContentProvider(Me.description)
        Me.SnapshotRange = New TextSnapshotRange(snapshot, startOffset, node.EndOffset.GetValueOrDefault(startOffset))
        Me.NavigationSnapshotOffset = New TextSnapshotOffset(snapshot, startOffset)
    End Sub

#End Region

#Region " Properties "

    Public ReadOnly Property Node As ObjectNodeBase
        Get
            Return Me.objectNode
        End Get
    End Property

#End Region

End Class
