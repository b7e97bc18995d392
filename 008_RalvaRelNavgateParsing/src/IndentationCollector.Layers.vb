Imports System.Collections.ObjectModel
Imports RalvaRel.Navgate.Parsing.Compiler
Imports RalvaRel.Navgate.Parsing.Compiler.Tokens
Imports RalvaRel.Navgate.Parsing.Identification
Imports RalvaRel.Navgate.Parsing.Parsing

''' <summary>
''' The scope stack used in identifier lookup. Depth is the index of the innermost layer, -1 when
''' the stack is empty.
''' </summary>
Partial Friend NotInheritable Class IndentationCollector

#Region "Data"

    Friend Property Indentations As Collection(Of Indentation)
        Get
            Return indentationList
        End Get
        Set(value As Collection(Of Indentation))
            indentationList = value
        End Set
    End Property

    Friend Property Depth As Integer
        Get
            Return depthValue
        End Get
        Set(value As Integer)
            depthValue = value
        End Set
    End Property

#End Region

#Region "Layers"

    ''' <summary>
    ''' Enters a data item: its record is in scope until the matching PopLayer.
    ''' </summary>
    Friend Sub PushLayer(identity As Identity)
        Dim item As New Indentation()
        Depth += 1
        item.IndentType = IndentType.DataItem
        item.Identity = identity
        Indentations.Add(item)
    End Sub

    ''' <summary>
    ''' Leaves the innermost data item.
    ''' </summary>
    Friend Sub PopLayer()
        RemoveLast(IndentType.DataItem)
    End Sub

    ''' <summary>
    ''' Undoes AddObject.
    ''' </summary>
    Friend Sub RemoveObject()
        RemoveLast(IndentType.[Object])
    End Sub

    ''' <summary>
    ''' Removes the innermost layer of the given type. Layers above it stay.
    ''' </summary>
    Private Sub RemoveLast(indentType As IndentType)
        For i As Integer = Indentations.Count - 1 To 0 Step -1
            If Indentations(i).IndentType = indentType Then
                Indentations.RemoveAt(i)
                Depth -= 1
                Return
            End If
        Next
    End Sub

#End Region

#Region "With scopes"

    ''' <summary>
    ''' The layers that ReenterWith entered.
    ''' </summary>
    Private ReadOnly reenteredList As New Collection(Of Indentation)

    ''' <summary>
    ''' Enters the with scope of the variable token. The scope starts after the token; the compile of
    ''' the whole procedure (not the replay of a line) records it in the compile unit.
    ''' </summary>
    Friend Sub AddVariable(cu As CompileUnit, token As IToken)
        Dim scope As New WithScope With {.StartOffset = token.EndOffset, .Identity = token.Identity}
        EnterWith(scope)
        If cu.SyntaxNodeLine Is Nothing Then cu.WithScopes.Add(scope)
    End Sub

    ''' <summary>
    ''' Sets where the innermost open with scope ends, and leaves it.
    ''' </summary>
    Friend Sub SetEndOffset(offset As Integer)
        For i As Integer = Indentations.Count - 1 To 0 Step -1
            If Indentations(i).IndentType = IndentType.[With] Then
                Indentations(i).WithScope.EndOffset = offset
                Indentations.RemoveAt(i)
                Depth -= 1
                Return
            End If
        Next
    End Sub

    ''' <summary>
    ''' Re-enters a with scope for the analysis of a single line.
    ''' </summary>
    Friend Sub ReenterWith(scope As WithScope)
        reenteredList.Add(EnterWith(scope))
    End Sub

    ''' <summary>
    ''' Leaves the with scopes entered by ReenterWith.
    ''' </summary>
    Friend Sub LeaveReenteredWiths()
        For Each item In reenteredList
            If Indentations.Remove(item) Then Depth -= 1
        Next
        reenteredList.Clear()
    End Sub

    Private Function EnterWith(scope As WithScope) As Indentation
        Dim item As New Indentation With {.IndentType = IndentType.[With], .Identity = scope.Identity, .WithScope = scope}
        Depth += 1
        Indentations.Add(item)
        Return item
    End Function

#End Region

End Class
