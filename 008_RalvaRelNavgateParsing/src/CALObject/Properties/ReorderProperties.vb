' Puts the properties of an object into the order that its container definition gives, then runs
' ChangeDrilldownProperty and reorders the property lists of its sections. ReorderObject and
' ReorderElement run the same three steps in the same order: sort the container's own Properties
' list in place, adjust the drilldown property, then pass each section to
' ReorderSectionProperties.
Imports RalvaRel.Navgate.Parsing.CALObject.Elements
Imports RalvaRel.Navgate.Parsing.CALObject.Sections

Namespace CALObject.Properties
Partial Public NotInheritable Class ReorderProperties
    Public Shared Sub ReorderObject(obj As Obj)
        ReorderPropertyList(obj)
        ChangeDrilldownProperty(obj)
        ReorderOtherPropertyLists(
            obj)
    End Sub

    ''' <summary>
    ''' Repeats passes until one pass makes no move, like a bubble sort that compares only ids the
    ''' definition contains; ids it lacks are skipped over and never compared. Example with
    ''' definition order 10, 20, 30 and list 30, 5, 10: the first pass moves 10 to the front, giving
    ''' 10, 30, 5, and the second pass finds nothing to move. An empty or one-item list ends after
    ''' one pass.
    ''' </summary>
    Private Shared Sub ReorderPropertyList(
            e As IPropertyContainer)
        Dim ordered As Boolean
        Dim pcd As PropertyContainerDefinition =
                e(False)

        Do Until ordered
            ordered = True
            For pos As Integer = 0 To e.Properties.Count - 2
                Dim propId As Integer = e.Properties(pos).PropertyId
                If pcd.Properties.Contains(propId) Then
                    Dim offset As Integer = 0
                    Dim found As Boolean = False
                    Do
                        offset += 1
                        ' Running past the end without finding another known id ends the search
                        ' for this position without a move.
                        If pos + offset <= e.Properties.Count - 1 Then
                            Dim nextId As Integer =
                                e.Properties(pos + offset).
                                    PropertyId
                            If pcd.Properties.Contains(nextId) Then
                                found = True
                                If pcd.Properties.IndexOf(propId) >
                                    e(False).Properties.IndexOf(nextId) _
                                    AndAlso
                                    pcd.Properties.Contains(nextId) Then
                                    ' Inserting the later item at pos shifts the rest right by
                                    ' one, so its old copy now sits at pos + offset + 1; any
                                    ' unknown ids in between end up after the current property.
                                    e.Properties.Insert(
                                        pos,
                                        e.Properties(pos + offset))
                                    e.Properties.RemoveAt(pos + offset +
                                                          1)
                                    ordered = False
                                End If
                            End If
                        Else
                            found = True
                        End If
                    Loop Until found
                End If
            Next
        Loop
    End Sub

    Private Shared Sub ReorderOtherPropertyLists(
            e As ISectionContainer)
        ' A Nothing Sections list is skipped, so containers without sections are left with only
        ' their own list reordered.
        If e.Sections IsNot Nothing Then
            For Each section As ISection In e.Sections
                ReorderSectionProperties(
                    section)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Runs the same three steps as ReorderObject, in the same order, for an element.
    ''' </summary>
    Private Shared Sub ReorderElement(
            e As IElement)
        ReorderPropertyList(e)
        ChangeDrilldownProperty(e)
        ReorderOtherPropertyLists(e)
    End Sub
End Class
End Namespace
