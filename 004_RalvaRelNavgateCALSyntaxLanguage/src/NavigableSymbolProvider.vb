#Region " Namespaces "

Imports ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt

#End Region

''' <summary>
''' Represents a definition provider that can provide navigable code symbols for a specific language.
''' </summary>
Friend NotInheritable Class NavigableSymbolProvider
    Implements INavigableSymbolProvider

    ''' <summary>
    ''' Without a parent symbol the objects of the text are returned; with one, the nodes inside
    ''' that object which belong in the list (ObjectNodeBase.AddToNavigableList).
    ''' </summary>
    Public Function GetSymbols(ByVal context As INavigableRequestContext, ByVal snapshotOffset As TextSnapshotOffset, ByVal parentSymbol As INavigableSymbol) As INavigableSymbolSet Implements INavigableSymbolProvider.GetSymbols
        Dim symbols As New List(Of INavigableSymbol)
        Dim parseData As Actipro.CALParseData = EditorFunctions.GetParseData(snapshotOffset.Snapshot)
        If parseData Is Nothing OrElse parseData.Parser.ObjectTree Is Nothing Then
            Return New NavigableSymbolSet(symbols)
        End If

        Dim parentObjectSymbol As NavigableObjectSymbol = TryCast(parentSymbol, NavigableObjectSymbol)
        If parentObjectSymbol Is Nothing Then
            For Each node As ObjectNodeBase In parseData.Parser.ObjectTree.Children
                symbols.Add(New NavigableObjectSymbol(node, parseData.Snapshot))
            Next
        Else
            AddMemberSymbols(parentObjectSymbol.Node, parseData.Snapshot, symbols)
        End If
        Return New NavigableSymbolSet(symbols)
    End Function

    Private Shared Sub AddMemberSymbols(ByVal parentNode As IObjectNode, ByVal snapshot As ITextSnapshot, ByVal symbols As List(Of INavigableSymbol))
        For Each node As ObjectNodeBase In parentNode.Children
            If node.AddToNavigableList() Then
                symbols.Add(New NavigableObjectSymbol(node, snapshot))
            End If
            AddMemberSymbols(node, snapshot, symbols)
        Next
    End Sub

End Class
