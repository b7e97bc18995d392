Namespace AddElement

    ''' <summary>
    ''' An entry of the "add element" menu: Header is its text, Execute adds the element and Path
    ''' then names where it went.
    ''' </summary>
    Public MustInherit Class AddElementBase
        Implements IAddElement

        Public MustOverride Function Execute() As Object Implements IAddElement.Execute

        Public MustOverride ReadOnly Property Path As String Implements IAddElement.Path

        Public MustOverride ReadOnly Property Header As String

        ''' <summary>
        ''' The editor offset the menu was opened at; the new element goes after the one there.
        ''' </summary>
        Public Property Offset As Integer

        ''' <summary>
        ''' The first id from Settings.UIDOffset (at least 1000) that none of ids is.
        ''' </summary>
        Protected Shared Function FirstFreeId(ids As IEnumerable(Of Integer)) As Integer
            Dim retval As Integer = Math.Max(Settings.UIDOffset, 1000)
            Do While ids.Contains(retval)
                retval += 1
            Loop
            Return retval
        End Function

    End Class

End Namespace
