' Shows one property of a single property container as a row in an Actipro property grid, and
' keeps the grid value and the CAL document text in step. The constructor sets PropertyId, whose
' setter fills in the name, value type, read-only flag, options and editor template from
' PropertyType. It then loads the value from the container's existing property or from its
' default. Value edits, dialogs and resets write the code through a DocumentUpdater built from the
' editor's current snapshot and the global PropertyGridItems snapshot, then re-read the parsed
' property. IDataErrorInfo validates against the property when it exists, otherwise against the
' container.
Imports System.ComponentModel
Imports System.Windows
Imports ActiproSoftware.Windows.Controls.PropertyGrid
Imports ActiproSoftware.Windows.Controls.PropertyGrid.Editors
Imports RalvaRel.Navgate.CALSyntaxLanguage
Imports RalvaRel.Navgate.Parsing.CALObject.Properties
Imports RalvaRel.Navgate.Parsing


Namespace Properties
Public NotInheritable Class PropertyGridItemProperty
    Inherits PropertyGridPropertyItem
    Implements IDataErrorInfo

#Region " Constructor "

    Private Property PropertyGridItems As PropertyGridItems

    Private Property PropertyContainer As IPropertyContainer

    Private Property Prop As IProperty

    Private Property PropertyValueType As PropertyValueType

    ''' <summary>
    ''' With no entry in the code, the row shows the container default and cannot be reset. With an
    ''' entry, it is marked modified and can be reset only if the container allows it.
    ''' </summary>
    Public Sub New(propertyGridItems2 As PropertyGridItems, propertyContainer2 As IPropertyContainer, propertyId2 As Integer)
        Me.PropertyGridItems = propertyGridItems2
        PropertyContainer = propertyContainer2
        ' This must run before the lines below, which read PropertyId, because assigning it runs
        ' the setter that fills DisplayName, ValueType and the other grid settings.
        PropertyId = propertyId2

        DefaultValue = propertyContainer2.DefaultValue(PropertyId)

        Prop = propertyContainer2.GetPropertyByPropertyType(PropertyId)

        If IsNothing(Prop) Then
            _value = propertyContainer2.DefaultValue(PropertyId)
            CanReset = False
        Else
            _value = Prop.PropertyGridValue
            IsModified = True
            If propertyContainer2.CanResetProperty(PropertyId) Then
                CanReset = True
            End If
        End If

    End Sub

#End Region

#Region " Get Default Value "

    Private _propertyId As Integer
    Public Property PropertyId As Integer
        Get
            Return _propertyId
        End Get
        Private Set(value As Integer)
            _propertyId = value
            DisplayName = PropertyType.GetById(value).Name
            PropertyValueType = PropertyType.GetById(value).PropertyValueType
            ValueType = PropertyFunctions.PropertyGridValueType(value)

            ' Code-typed values cannot be typed into the grid cell.
            If PropertyValueType = PropertyValueType.Code Then
                IsReadOnly = True
            End If

            If PropertyType.GetById(value).Options IsNot Nothing Then
                StandardValues = PropertyType.GetById(value).Options
            End If


            ' Value types listed in PropertyValueTypeDialog get Actipro's dialog text box template
            ' instead of the default editor.
            If Specifications.PropertyValueTypeDialog.Contains(PropertyValueType) Then
                ValueTemplate = FindResource(BuiltinEditors.DialogTextBoxValueTemplateKey)
            End If

        End Set
    End Property

#End Region

#Region " Get/Set Value "

    Private _value As Object

    Public Overrides Property Value As Object
        Get
            Return _value
        End Get
        Set(ByVal value As Object)
            ' Settings.ErrorHandling chooses whether a failing write is swallowed with a beep or
            ' raised to the caller.
            If RalvaRel.Navgate.Parsing.Settings.ErrorHandling Then
                SafeSetValue(value)
            Else
                UnsafeSetValue(value)
            End If
        End Set
    End Property

    Private Sub SafeSetValue(value As Object)
        Try
            UnsafeSetValue(value)
        Catch ex As Exception
            Beep()
        End Try
    End Sub

    Private Sub UnsafeSetValue(value As Object)

        ' The typed value is shown before the document is touched, so it stays visible even when
        ' UpdateProperty returns False.
        _value = value
        MyBase.Value = _value

        'Add Property to Code

        Dim differ As New CALSyntaxLanguage.DocumentUpdater(PropertyGridItems.CALEditor.CALEditorDocument.CurrentSnapshot, Classes.GlobalVariables.PropertyGridItems.Snapshot)

        ' When the code actually changed, RefreshValue replaces the typed value with the one
        ' parsed back from the document.
        If differ.UpdateProperty(PropertyContainer, PropertyId, value) Then
            RefreshValue()
        End If

        CanReset = True

        ' CanReset is first set True, then cleared together with IsModified for properties the
        ' container never allows to be reset.
        If Not PropertyContainer.CanResetProperty(PropertyId) Then
            CanReset = False
            IsModified = False
        End If

        ' This lets the owner add or drop rows of this container whose presence or visibility
        ' changed after the edit.
        PropertyGridItems.Refresh(PropertyContainer)

    End Sub

#End Region

#Region " OnDialog "

    Public Sub OnDialog()

        'If Entry is Missing, Add Property Code for Further Edit
        If IsNothing(Prop) Then
            ' An empty value is written first so that the dialog has a code entry to edit. Prop is
            ' fetched again and may still be Nothing, in which case no dialog opens.
            Dim documentHandler As New CALSyntaxLanguage.DocumentUpdater(PropertyGridItems.CALEditor.CALEditorDocument.CurrentSnapshot, Classes.GlobalVariables.PropertyGridItems.Snapshot)
            documentHandler.UpdateProperty(PropertyContainer, PropertyId, "")
            Prop = PropertyContainer.GetPropertyByPropertyType(PropertyId)
        End If

        If Not IsNothing(Prop) Then
            ' The code is rewritten and the row reloaded only when the dialog returns True.
            If PropertyGridOnDialogProvider.PropertyGridOnDialog(Prop, PropertyGridItems.CALEditor) Then
                Dim differ As New CALSyntaxLanguage.DocumentUpdater(PropertyGridItems.CALEditor.CALEditorDocument.CurrentSnapshot, Classes.GlobalVariables.PropertyGridItems.Snapshot)
                differ.RefreshProperty(PropertyContainer, True)
                RefreshValue()
            End If
        End If

    End Sub

#End Region

#Region " Refresh Property "

    ''' <summary>
    ''' Finds the property again by id, moves the editor caret to its start when a location is
    ''' known, and copies its grid value into the field and the base value. When no property is
    ''' found, the displayed value is left as it was.
    ''' </summary>
    Private Sub RefreshValue()
        Prop = PropertyContainer.GetPropertyByPropertyType(PropertyId)
        If Not IsNothing(Prop) Then
            If Prop.Range.StartLocation IsNot Nothing Then
                CALSyntaxLanguage.CALFunctions.GotoLocation(PropertyGridItems.CALEditor.CALSyntaxEditor, Prop.Range.StartLocation.Position)
            End If
            _value = Prop.PropertyGridValue
            MyBase.Value = _value
        End If
    End Sub

#End Region

#Region " Validate Value "

    ''' <summary>
    ''' Only the "Value" column is checked. Returning Nothing means the value is valid.
    ''' </summary>
    Default ReadOnly Property Item(ByVal columnName As String) As String Implements System.ComponentModel.IDataErrorInfo.Item
        Get

            If columnName = "Value" Then

                If IsNothing(Prop) Then
                    If Not PropertyContainer.ValidPropertyGridValue(PropertyId, Value) Then
                        Return "Not a valid value."
                    End If
                Else
                    If Not Prop.ValidPropertyGridValue(Value) Then
                        Return Prop.ErrorMessage
                    End If
                End If

            End If
            Return Nothing

        End Get
    End Property

    ''' <summary>
    ''' No object-level error is ever reported.
    ''' </summary>
    ReadOnly Property [Error] As String Implements System.ComponentModel.IDataErrorInfo.Error
        Get
            Return Nothing
        End Get
    End Property

#End Region

#Region " Reset "

    ''' <summary>
    ''' Removes the entry from the code and shows the container default again. Prop is re-fetched so
    ''' that later edits and dialogs see whether an entry still exists.
    ''' </summary>
    Public Overrides Sub Reset()
        Dim differ As New CALSyntaxLanguage.DocumentUpdater(PropertyGridItems.CALEditor.CALEditorDocument.CurrentSnapshot, Classes.GlobalVariables.PropertyGridItems.Snapshot)
        differ.RemoveProperty(PropertyContainer, PropertyId)
        Prop = PropertyContainer.GetPropertyByPropertyType(PropertyId)

        _value = PropertyContainer.DefaultValue(PropertyId)
        MyBase.Value = _value

        CanReset = False
        IsModified = False
    End Sub

#End Region

#Region " ToString "


    ''' <summary>
    ''' For example, a DisplayName of "Caption" and a value of "Orders" give "Caption-Orders".
    ''' </summary>
    Public Overrides Function ToString() As String
        Return $"{DisplayName}-{Value}"
    End Function

#End Region


End Class
End Namespace
