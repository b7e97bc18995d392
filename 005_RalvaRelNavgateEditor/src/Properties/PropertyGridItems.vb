' Builds the rows an Actipro property grid displays for the selected property containers.
' SetPropertyContainers records the editor and the parse snapshot. For one container it builds a
' single category of PropertyGridItemProperty rows. For several, it builds one category per
' distinct container definition, filled with PropertyGridItemProperties rows. GetDataAccessors
' hands this prebuilt list to the grid. Refresh is called by a single-container row after an edit
' and patches that one category in place. Global settings choose which property ids are listed:
' the MostUsed mode, the Filled mode, and whether definitions are combined.
Imports System.Collections.ObjectModel
Imports System.Text
Imports ActiproSoftware.Text
Imports ActiproSoftware.Windows.Controls.PropertyGrid.Primitives
Imports RalvaRel.Navgate.CALSyntaxLanguage.Actipro
Imports RalvaRel.Navgate.Parsing.CALObject.Properties

Namespace Properties
Public NotInheritable Class PropertyGridItems
    Implements IDataFactory

    ''' <summary>
    ''' The list given to the grid. SetPropertyContainers replaces it each time it is called.
    ''' </summary>
    Private Property Items As New List(Of IDataAccessor)

    Public Property CALEditor As CALEditor

    ''' <summary>
    ''' The snapshot of the last parse. Rows read it through the global PropertyGridItems reference
    ''' when they build DocumentUpdaters.
    ''' </summary>
    Public Property Snapshot As ITextSnapshot

#Region " Set PropertyContainer "

    Public Sub SetPropertyContainers(calEditor2 As CALEditor, propertyContainers As Collection(Of IPropertyContainer))
        CALEditor = calEditor2

        ' Without parse data, the snapshot from the previous selection is kept.
        If IsNothing(CALEditor.CALSyntaxEditor.Document.ParseData) = False Then
            Dim parseInfo As CALParseData = CALEditor.CALSyntaxEditor.Document.ParseData
            Snapshot = parseInfo.Snapshot
        End If

        Items.Clear()
        ' Exactly one container takes the single path. Zero containers take the multiple path,
        ' which then finds no definitions and returns an empty list.
        If propertyContainers.Count = 1 Then
            Items = SetSinglePropertyContainer(propertyContainers.Item(0))
        Else
            Items = SetMultiplePropertyContainerCollection(propertyContainers)
        End If

    End Sub

#End Region

#Region " Single "

    Private _propertyContainer As IPropertyContainer

    Private Function SetSinglePropertyContainer(propertyContainer As IPropertyContainer) As List(Of IDataAccessor)
        _propertyContainer = propertyContainer
        Return DataAccessorsOfPropertyContainer(_propertyContainer)
    End Function

    ''' <summary>
    ''' Returns an empty list when the container or its definition is Nothing, otherwise exactly one
    ''' category. Refresh depends on this one-category shape.
    ''' </summary>
    Private Function DataAccessorsOfPropertyContainer(propertyContainer As IPropertyContainer) As List(Of IDataAccessor)
        Dim result As New List(Of IDataAccessor)
        Dim add As Boolean

        If propertyContainer IsNot Nothing Then
            Dim propertyContainerDefinition As PropertyContainerDefinition = propertyContainer.PropertyContainerDefinition(False)

            'Add Category Item
            If propertyContainerDefinition IsNot Nothing Then
                Dim categoryItem As New PropertyGridCategoryItem(propertyContainerDefinition.Name)

                ' The flag passed to GridProperties is True only in MostUsed mode.
                For Each PropertyId As Integer In propertyContainerDefinition.GridProperties(Classes.GlobalVariables.PropertyItemsShowType = PropertyItemsShowType.MostUsed)
                    add = False
                
                    'Add only specific
                    If Classes.GlobalVariables.PropertyItemsShowType = PropertyItemsShowType.Filled Then
                        If Not IsNothing(propertyContainer.GetPropertyByPropertyType(PropertyId)) Then
                            add = True
                        End If
                    Else
                        add = True
                    End If

                    'Filter PropetyContainer Byvisible
                    If Not propertyContainer.PropertyVisible(PropertyId) Then
                        add = False
                    End If
                
                    If add Then
                        Dim item As New PropertyGridItemProperty(Me, propertyContainer, PropertyId)
                        categoryItem.Accessors.Add(item)
                    End If

                Next

                result.Add(categoryItem)

            End If

        End If

        Return result

    End Function

#End Region

#Region " Multiple "

    ''' <summary>
    ''' Groups the containers by definition and builds one category per group. For example, if two
    ''' containers share definition A and one has definition B, the categories are "A's PluralName
    ''' (2)" and "B's Name".
    ''' </summary>
    Private Function SetMultiplePropertyContainerCollection(propertyContainers As Collection(Of IPropertyContainer)) As List(Of IDataAccessor)

        'Categories
        Dim pcdc As New Collection(Of PropertyContainerDefinition)
        For Each propertyContainer In propertyContainers
            Dim propertyContainerDefinition As PropertyContainerDefinition = propertyContainer.PropertyContainerDefinition(Classes.GlobalVariables.PropertyGridCombined)
            ' Contains compares with Equals, while the counting and collection loops below compare
            ' with Is. The two only agree when each definition is a single shared instance.
            If Not pcdc.Contains(propertyContainerDefinition) Then
                pcdc.Add(propertyContainerDefinition)
            End If
        Next

        Dim propertyContainerDefinition2 As PropertyContainerDefinition

        Dim categoryItem As PropertyGridCategoryItem
        Dim noOfItems As Integer

        Dim gpl As New Collection(Of Integer)
        Dim result As New List(Of IDataAccessor)
        Dim add As Boolean

        'Loop all Types
        For Each propertyContainerDefinition2 In pcdc

            'Count no of PropertyContainers of the Same Type
            noOfItems = 0
            For Each propertyContainer In propertyContainers
                If propertyContainer.PropertyContainerDefinition(Classes.GlobalVariables.PropertyGridCombined) Is propertyContainerDefinition2 Then
                    noOfItems += 1
                End If
            Next

            'Set Container Name
            categoryItem = New PropertyGridCategoryItem(ContainerTypeName(propertyContainerDefinition2, noOfItems))

            'Collect All Properties of the Same Type
            gpl.Clear()
            For Each propertyContainer In propertyContainers
                If propertyContainer.PropertyContainerDefinition(Classes.GlobalVariables.PropertyGridCombined) Is propertyContainerDefinition2 Then
                    If Not propertyContainer.PropertyContainerDefinition(False) Is Nothing Then
                        ' The union of the grid property ids from each group member's own
                        ' uncombined definition, in the order they are first seen.
                        For Each pid In propertyContainer.PropertyContainerDefinition(False).GridProperties(Classes.GlobalVariables.PropertyItemsShowType = PropertyItemsShowType.MostUsed)
                            If Not gpl.Contains(pid) Then
                                gpl.Add(pid)
                            End If
                        Next
                    End If
                End If

            Next

            For Each PropertyId As Integer In gpl

                'Add All in Full
                add = False
                ' In Filled mode, an id is listed if any selected container has an entry for it,
                ' even one outside this group.
                If Classes.GlobalVariables.PropertyItemsShowType = PropertyItemsShowType.Filled Then

                    For Each container In propertyContainers
                        If Not IsNothing(container.GetPropertyByPropertyType(PropertyId)) Then
                            add = True
                        End If
                    Next


                Else
                    add = True
                End If

                If add Then
                    Dim item As New PropertyGridItemProperties(CALEditor, propertyContainers, propertyContainerDefinition2, PropertyId)
                    categoryItem.Accessors.Add(item)
                End If

            Next
            result.Add(categoryItem)

        Next

        Return result

    End Function

    ''' <summary>
    ''' Returns the singular name for one container and "PluralName (count)" otherwise. It returns
    ''' Nothing when there is no definition.
    ''' </summary>
    Private Shared Function ContainerTypeName(propertyContainerDefinition As PropertyContainerDefinition, noOfItems As Integer) As String
        If propertyContainerDefinition IsNot Nothing Then
            If noOfItems = 1 Then
                Return propertyContainerDefinition.Name
            Else
                Return $"{propertyContainerDefinition.PluralName} ({noOfItems})"
            End If
        Else
            Return Nothing
        End If
    End Function

#End Region

#Region " Get DataAccessors "

    ''' <summary>
    ''' The prebuilt Items are returned only when the grid passes no values. Any values array yields
    ''' Nothing.
    ''' </summary>
    Public Function GetDataAccessors(values() As Object, options As DataFactoryOptions) As IList(Of IDataAccessor) _
        Implements IDataFactory.GetDataAccessors

        If IsNothing(values) Then
            Return Items
        Else
            Return Nothing
        End If

    End Function

#End Region

#Region " Refresh "

    ''' <summary>
    ''' Acts only when one category is shown and rebuilding the given container also yields one
    ''' category. Existing accessors are cast to PropertyGridItemProperty, which holds only for
    ''' lists built by the single path.
    ''' </summary>
    Public Sub Refresh(newPropertyContainer As IPropertyContainer)
        Dim gpl As New Collection(Of Integer)

        If IsNothing(newPropertyContainer) Then
            Exit Sub
        End If

        If Not Items.Count = 1 Then
            Exit Sub
        End If

        Dim accessors As List(Of IDataAccessor) = DataAccessorsOfPropertyContainer(newPropertyContainer)
        If Not accessors.Count = 1 Then
            Exit Sub
        End If

        Dim refreshItem As Boolean
        Dim existingCategoryItem As PropertyGridCategoryItem = Items.Item(0)
        Dim newCategoryItem As PropertyGridCategoryItem = accessors.Item(0)
        Dim i As Integer

        i = 0
        Dim pgi As PropertyGridItemProperty
        ' A row is kept when its id is still in the definition's Properties and visible; otherwise
        ' it is removed. The index advances only on a keep, because RemoveAt shifts the later rows
        ' down.
        Do While i < existingCategoryItem.Accessors.Count

            pgi = existingCategoryItem.Accessors.Item(i)

            If newPropertyContainer.PropertyContainerDefinition(False).Properties.Contains(pgi.PropertyId) Then
                If newPropertyContainer.PropertyVisible(pgi.PropertyId) Then
                    i += 1
                    If Not gpl.Contains(pgi.PropertyId) Then
                        gpl.Add(pgi.PropertyId)
                    End If
                Else
                    existingCategoryItem.Accessors.RemoveAt(i)
                    refreshItem = True
                End If
            Else
                existingCategoryItem.Accessors.RemoveAt(i)
                refreshItem = True
            End If
        Loop

        ' Rows for ids not already kept are appended from the rebuilt list, so existing row
        ' instances survive. For example, existing ids {1,2,3}, with 2 now hidden, and rebuilt ids
        ' {1,3,4} give {1,3,4}.
        For Each pgi2 As PropertyGridItemProperty In newCategoryItem.Accessors
            If Not gpl.Contains(pgi2.PropertyId) Then
                existingCategoryItem.Accessors.Add(pgi2)
                refreshItem = True
            End If
        Next

        ' The global reference is reassigned only when a row was added or removed.
        If refreshItem Then
            Classes.GlobalVariables.PropertyGridItems = Me
        End If

    End Sub

#End Region

    ''' <summary>
    ''' The category texts are joined with no separator.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim result As New StringBuilder

        For Each Item In Items
            result.Append(Item.ToString)
        Next

        Return result.ToString
    End Function


End Class
End Namespace
