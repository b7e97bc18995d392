' Edits one property across several property containers at once in a property grid, and groups
' such items under categories whose text joins the category name with each child's text. The
' item's constructor keeps only the containers that share the given definition and sets the
' property id first, so the display name, editor and read-only state are known. It then merges
' their values into one shown value, or none when they differ. Setting the value stores it and
' sends it through a document updater to every kept container, and resetting removes the property
' from all of them.
Imports System.Collections.ObjectModel

Imports ActiproSoftware.Windows.Controls.PropertyGrid
Imports ActiproSoftware.Windows.Data

Imports RalvaRel.Navgate.Parsing.CALObject.Properties

Namespace Properties
    Public NotInheritable Class PropertyGridCategoryItem
        Inherits ActiproSoftware.Windows.Controls.PropertyGrid.Primitives.CategoryDataAccessor

        ''' <summary>Initializes a new instance of the <see cref="PropertyGridCategoryItem"/> class with the specified display name.</summary>
        ''' <param name="displayName2">The display name.</param>	
        Public Sub New(displayName2 As String)
            MyBase.New(displayName2)
        End Sub

        ''' <summary>Returns the text that represents this instance.</summary>
        ''' <returns>The text that represents this instance.</returns>
        Public Overrides Function ToString() As String
            ' The result is the display name followed directly by each accessor's own text with no
            ' separator, e.g. name "General" with accessors whose text is "A" and "B" gives
            ' "GeneralAB".
            Dim textBuilder As New System.Text.StringBuilder
            textBuilder.Append(MyBase.DisplayName)

            For Each entry As ActiproSoftware.Windows.Controls.PropertyGrid.Primitives.IDataAccessor In MyBase.Accessors
                textBuilder.Append(entry.ToString())
            Next

            Return textBuilder.ToString()
        End Function


    End Class

    Public NotInheritable Class PropertyGridItemProperties
        Inherits ActiproSoftware.Windows.Controls.PropertyGrid.PropertyGridPropertyItem
        Implements System.ComponentModel.IDataErrorInfo

        ''' <summary>
        ''' Supplies the current document snapshot on which every value update and reset is based.
        ''' </summary>
        Private Property CALEditor As RalvaRel.Navgate.Editor.CALEditor
        ''' <summary>
        ''' Holds only the containers whose combined-grid definition matched in the constructor;
        ''' Reset reads its default from the first of them.
        ''' </summary>
        Private Property PropertyContainers As Collection(Of RalvaRel.Navgate.Parsing.CALObject.Properties.IPropertyContainer)
        Private Property PropertyValueType As RalvaRel.Navgate.Parsing.CALObject.Properties.PropertyValueType
        ''' <summary>Initializes a new instance of the <see cref="PropertyGridItemProperties"/> class.</summary>        
        Public Sub New(calEditor2 As RalvaRel.Navgate.Editor.CALEditor, propertyContainers2 As Collection(Of RalvaRel.Navgate.Parsing.CALObject.Properties.IPropertyContainer), propertyContainerDefinition As RalvaRel.Navgate.Parsing.CALObject.Properties.PropertyContainerDefinition, propertyId2 As Integer)

            Dim firstProperty As Boolean = True
            Dim propertyContainer As RalvaRel.Navgate.Parsing.CALObject.Properties.IPropertyContainer
            Dim property1 As RalvaRel.Navgate.Parsing.CALObject.Properties.IProperty

            CALEditor = calEditor2
            ' Must be set before the loop, because the setter configures name, type, read-only
            ' state and editor, and the loop reads PropertyId for each container.
            PropertyId = propertyId2
            PropertyContainers = propertyContainers2
            ' Starts resettable; only the first container that yields a non-null value can turn
            ' this off.
            Me.CanReset = True
            ' Replaces the list just assigned, so only matching containers are kept and later
            ' updated.
            PropertyContainers = New Collection(Of RalvaRel.Navgate.Parsing.CALObject.Properties.IPropertyContainer)

            For Each propertyContainer In propertyContainers2
                If propertyContainer.PropertyContainerDefinition(RalvaRel.Navgate.Editor.Classes.GlobalVariables.PropertyGridCombined) Is propertyContainerDefinition Then

                    Dim propertyValue As Object

                    PropertyContainers.Add(propertyContainer)

                    property1 = propertyContainer.GetPropertyByPropertyType(PropertyId)

                    ' A container without the property shows its default; one with it marks the
                    ' whole item modified, so a single explicit value among many defaults is
                    ' enough.
                    If IsNothing(property1) Then
                        propertyValue = propertyContainer.DefaultValue(PropertyId)
                    Else
                        propertyValue = property1.PropertyGridValue
                        Me.IsModified = True
                    End If

                    ' Null values, explicit or default, are skipped and never clear the shared
                    ' value, e.g. "A", Nothing, "A" still shows "A".
                    If IsNothing(propertyValue) <> True Then
                        If firstProperty Then
                            If propertyContainer.CanResetProperty(PropertyId) <> True Then
                                Me.CanReset = False
                            End If

                            _value = propertyValue

                            firstProperty = False
                        Else
                            If IsNothing(_value) = False Then
                                ' Values are compared as text; the first mismatch clears the shown
                                ' value and the IsNothing check keeps it cleared, e.g. "A", "A",
                                ' "B" shows nothing.
                                If _value.ToString <> propertyValue.ToString Then
                                    _value = Nothing
                                End If
                            End If
                        End If
                    End If
                End If
            Next

        End Sub

        Private _propertyId As Integer
        Private Property PropertyId As Integer
            Get
                Return _propertyId
            End Get
            Set(value As Integer)
                _propertyId = value

                Me.DisplayName = RalvaRel.Navgate.Parsing.CALObject.Properties.PropertyType.GetById(value).Name

                PropertyValueType = RalvaRel.Navgate.Parsing.CALObject.Properties.PropertyType.GetById(value).PropertyValueType
                ' Boolean types get a Boolean value type and Version types become read-only; only
                ' other types take the type's options as standard values, and only when it has
                ' some.
                Select Case PropertyValueType
                    Case RalvaRel.Navgate.Parsing.CALObject.Properties.PropertyValueType.XSDBoolean
                        Me.ValueType = GetType(Boolean)
                    Case RalvaRel.Navgate.Parsing.CALObject.Properties.PropertyValueType.System_Version
                        IsReadOnly = True
                    Case Else
                        If Not RalvaRel.Navgate.Parsing.CALObject.Properties.PropertyType.GetById(value).Options Is Nothing Then
                            Me.StandardValues = RalvaRel.Navgate.Parsing.CALObject.Properties.PropertyType.GetById(value).Options
                        End If
                End Select
                ' Checked for every value type, so a dialog type may also be read-only or carry
                ' options.
                If RalvaRel.Navgate.Parsing.Specifications.PropertyValueTypeDialog.Contains(PropertyValueType) Then
                    Me.ValueTemplate = CType(Me.FindResource(ActiproSoftware.Windows.Controls.PropertyGrid.Editors.BuiltinEditors.DialogTextBoxValueTemplateKey), System.Windows.DataTemplate)
                End If
            End Set
        End Property

        ''' <summary>Gets or sets the value associated with this item.</summary>
        Public Overrides Property Value As Object
            Get
                Return _value
            End Get
            Set(value As Object)
                ' The global error-handling setting decides whether a failed update is swallowed
                ' with a beep or thrown to the caller.
                If RalvaRel.Navgate.Parsing.Settings.ErrorHandling Then
                    SafeSetValue(value)
                Else
                    UnsafeSetValue(value)
                End If
            End Set
        End Property

        Private Sub SafeSetValue(value2 As Object)
            Try
                UnsafeSetValue(value2)
            Catch ex As Exception
                Beep()
            End Try
        End Sub

        Private Sub UnsafeSetValue(value2 As Object)
            ' The field is written before the document update, so if the update throws the item
            ' still shows the new value.
            _value = value2

            ' Each write builds a fresh updater from the editor's current snapshot and the grid
            ' items' snapshot, then applies the value to every kept container for this id.
            Dim updater As New RalvaRel.Navgate.CALSyntaxLanguage.DocumentUpdater(CALEditor.CALEditorDocument.CurrentSnapshot, RalvaRel.Navgate.Editor.Classes.GlobalVariables.PropertyGridItems.Snapshot)
            updater.UpdateProperties(PropertyContainers, PropertyId, value2)
        End Sub
        ''' <summary>Resets the value associated with this item.</summary>
        Public Overrides Sub Reset()
            Dim updater As New RalvaRel.Navgate.CALSyntaxLanguage.DocumentUpdater(CALEditor.CALEditorDocument.CurrentSnapshot, RalvaRel.Navgate.Editor.Classes.GlobalVariables.PropertyGridItems.Snapshot)
            updater.RemoveProperties(PropertyContainers, PropertyId)

            ' Requires at least one matched container; the shown value becomes the first
            ' container's default. Assigning through MyBase uses the base setter, so no second
            ' document update is made.
            _value = PropertyContainers.Item(0).DefaultValue(PropertyId)
            MyBase.Value = _value
        End Sub

        ''' <summary>Returns the text that represents this instance.</summary>
        ''' <returns>The text that represents this instance.</returns>
        Public Overrides Function ToString() As String
            ' A value of Nothing formats as empty text, e.g. "Caption-" instead of "Caption-X".
            Return String.Format("{0}-{1}", Me.DisplayName, Me.Value)
        End Function

        Private _value As Object
#Region "IDataErrorInfo Members"

#Region "Error"

        ''' <summary>
        ''' Returns Nothing, so the item never reports an object-level error.
        ''' </summary>
        Public ReadOnly Property [Error]() As String Implements System.ComponentModel.IDataErrorInfo.[Error]
            Get
                Return Nothing
            End Get
        End Property

#End Region '#Region "Error"

#Region "this"

        ''' <summary>
        ''' Returns Nothing for every column name, so no per-property error is reported.
        ''' </summary>
        Public ReadOnly Property Item(columnName As String) As String Implements System.ComponentModel.IDataErrorInfo.Item
            Get
                Return Nothing
            End Get
        End Property

#End Region '#Region "this"

#End Region '#Region "IDataErrorInfo Members"

    End Class

End Namespace
